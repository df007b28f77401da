using System;
using Connectivity.InventorAddin.EdmAddin;

namespace EdmSecurityClientAddIn
{
    /// <summary>
    /// A second add-in, as other add-ins use 017's sign-in service: it registers with EdmSecurity
    /// (which puts the "Data Management Server" menu into the file menus) and prints the sign-in
    /// and sign-out events with the session they carry.
    /// </summary>
    public class ClientAddInServer : Inventor.ApplicationAddInServer
    {
        private static readonly Guid AddinId = new Guid("6A1B8F64-2C0E-4E53-9C1A-5D3E7A2B9F10");

        public void Activate(Inventor.ApplicationAddInSite AddInSiteObject, bool FirstTime)
        {
            EdmSecurity.Instance.EdmSignIn += OnSignIn;
            EdmSecurity.Instance.EdmSignOut += OnSignOut;
            bool registered = EdmSecurity.Instance.RegisterAddin(AddinId, "Example client", null, false);
            Console.WriteLine("client add-in registered: " + registered);
        }

        public void Deactivate()
        {
            EdmSecurity.Instance.EdmSignIn -= OnSignIn;
            EdmSecurity.Instance.EdmSignOut -= OnSignOut;
            EdmSecurity.Instance.UnregisterAddin(AddinId);
        }

        public void ExecuteCommand(int CommandID)
        {
        }

        public object Automation
        {
            get { return null; }
        }

        private void OnSignIn(object sender, EventArgs e)
        {
            EdmSecurityContext context = EdmSecurity.Instance.GetEdmSecurityContext();
            Console.WriteLine("client add-in: signed in, user id " + context.UserID + " on " + context.RemoteHost);
        }

        private void OnSignOut(object sender, EventArgs e)
        {
            Console.WriteLine("client add-in: signed out");
        }
    }
}
