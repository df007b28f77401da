namespace Connectivity.Core.Replication.SiteServiceProxy
{
    [System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "2.0.50727.42")]
    public delegate void SignInSiteCompletedEventHandler(object sender,
        System.ComponentModel.AsyncCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "2.0.50727.42")]
    public delegate void DownloadResourceCompletedEventHandler(object sender,
        DownloadResourceCompletedEventArgs e);
}
