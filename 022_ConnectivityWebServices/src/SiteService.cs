using System;
using System.ComponentModel;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;

using Connectivity.Core.Services;
using Connectivity.Web.Services.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services
{
    /// <summary>
    /// Web Service of SiteService for client applications 
    /// that require a remote interface
    /// </summary>
    [WebService(Namespace="http://AutodeskDM/Services/Site/01/02/2007/")]
    public class SiteService : System.Web.Services.WebService
    {
        protected const string m_ServiceName = "Site";
        protected const string m_ServiceSignatureChange = "01/02/2007";
        /// <summary>
        /// Must match the Namespace in the WebService attribute on this class.
        /// </summary>
        public const string UriUID = "http://AutodeskDM/Services/Site/01/02/2007/";

        // One SiteService needed
        protected static Connectivity.Core.Services.SiteServices m_siteService = new Connectivity.Core.Services.SiteServices();

        /// Header to store the SecurityToken 
        public SecurityHeader securityHeader;

        private IContainer components;

        public SiteService()
        {
            //CODEGEN: This call is required by the ASP.NET Web Services Designer
            InitializeComponent();
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if(disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion


        /// <summary>
        /// Returns the requested byte range from firstByte to lastByte as one array. The buffer is
        /// sized from the stream's Length cast to int, so the stream must report Length and a range
        /// must stay below int.MaxValue bytes.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public byte[] DownloadResource(long resourceid, long versionid, int version, string extension, long firstByte, long lastByte)
		{
			try
			{
                using (System.IO.Stream resourceStream = m_siteService.DownloadResource(
                    new Connectivity.Core.Objects.Resource(resourceid, versionid, version, extension),
                    firstByte, lastByte))
                {
                // Length is read once for the buffer size, and the buffer is filled until that
                // many bytes have been read.
                byte[] buf = new byte[(int)resourceStream.Length];
                int offset = 0;
                int count;
                while (offset < buf.Length && (count = resourceStream.Read(buf, offset, buf.Length - offset)) > 0)
                    offset += count;
				return buf;
                }
			}
			catch(Exception ex)
			{
				throw new ExceptionEncoder(ex).ToSoapException(Context);
			}
		}


		/// <summary>
		/// The header direction is Out: no token is read from the request, and the header is sent
		/// back to the caller.
		/// </summary>
		[WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.Out)]
        public void SignInSite(string fromsite, byte[] data, byte[] signature, Guid knowledgeguid)
        {
            try
            {
                Connectivity.Core.Services.SecurityService securityService = new Connectivity.Core.Services.SecurityService();
                Token tok = m_siteService.SignInSite(fromsite, data, signature, knowledgeguid);
                // The header is set only after SignInSite returns. If sign-in throws, the fault
                // carries no security header.
                securityHeader = SecurityExtension.CreateSecurityHeader(tok);            
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }
    }
}
