using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using Connectivity.Core.Security;
using Connectivity.Core;
using Connectivity.Core.Services;
using Connectivity.Core.Util;



namespace Connectivity.Web.Services
{
	public class Global : System.Web.HttpApplication
	{
		public const string BaseNamespaceUri = "http://AutodeskDM/Services/";
		public const string GlobalSignature = "01/02/2007";

		public const string ADMSEnabled = "ADMSEnabled";

		public Global()
		{			
			InitializeComponent();			
		}	
		protected void Application_Start(Object sender, EventArgs e)
		{				
			FacilityConfiguration.Instance();
			// Loads facility configuration before enabling the site.
			EnableCurrentsite(true);
		}

		protected void Application_PreRequestHandlerExecute( Object sender, EventArgs e ) {
			// EnableCurrentsite sets the flag only on success. A failed enable at startup is
			// therefore retried on each later request.
			if( !CurrentsiteEnabled )
				EnableCurrentsite(true);
		}


		protected void Application_End(Object sender, EventArgs e)
		{
			EnableCurrentsite(false);
		}

		private bool CurrentsiteEnabled {
			// Any non-null value means enabled.
			get { return Application[ADMSEnabled] != null; }
		}

		private void EnableCurrentsite( bool benable ) {
			try {
				// Runs as the system principal. Exceptions are caught and dropped, so a failed
				// enable or disable leaves the flag unchanged.
				SystemPrincipal.Assign();
				// Called through a variable: Mono sends a call made straight on "new" past the
				// service's context sink (no transaction, no checks).
				Connectivity.Core.Services.KnowledgeMasterService knowledgeMaster = new Connectivity.Core.Services.KnowledgeMasterService();
				knowledgeMaster.EnableCurrentSite(benable);
				// Storing null makes CurrentsiteEnabled false after a disable.
				Application[ADMSEnabled] = benable ? ADMSEnabled : null;
			}
			catch ( Exception ) { }
		}




		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion
	}
}
