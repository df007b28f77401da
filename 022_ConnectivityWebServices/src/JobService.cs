using System;
using System.Collections;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Protocols;

using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Services;

namespace Connectivity.Web.Services
{
	using Core = Connectivity.Core;
	/// <summary>
	/// Factory Job related functions.
	/// </summary>
	[WebService( Namespace = UriUID )]
	public class JobService : WebService
	{
		#region Members

		protected const string m_ServiceName = "Job";
		protected const string m_ServiceSignatureChange = "01/02/2007";		

		/// <summary>
		/// One static core service is shared by every request and instance of this web service.
		/// </summary>
		protected static Core.Services.JobService m_JobService = new Core.Services.JobService();

		/// <summary>
		/// Uniform resource identifier to the Job web service
		/// </summary>
		public const string UriUID = "http://AutodeskDM/Services/Job/" + m_ServiceSignatureChange + "/";

		/// <summary>
		/// Filled from the incoming SOAP header by the framework before each web method runs.
		/// </summary>
		public SecurityHeader securityHeader;

		#region Dispose

			private IContainer components;

			/// <summary>
			/// Constructor
			/// </summary>
			public JobService()
			{
				// CODEGEN: This call is required by the ASP.NET Web Services Designer
				InitializeComponent();
			}

			/// <summary>
			/// This function is called by the ASP.NET Web Services Designer
			/// in order to initialize the service.
			/// </summary>
			private void InitializeComponent()
			{
			}

			/// <summary>
			/// Dispose of resources directly. This overrides the base function
			/// because it needs to dispose of the components.
			/// </summary>
			/// <param name="disposing">True to dispose of all resources, otherwise false to dispose of only the 
			/// unmanaged resources.</param>
			protected override void Dispose(bool disposing)
			{
				if (disposing && components!=null)
				{
					components.Dispose();
				}
				base.Dispose(disposing);
			}

		#endregion

		#endregion

		#region Methods

			[WebMethod]
			[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
			public Objects.Job[] GetAllJobs()
			{
				try
				{
					// Any failure here, including a conversion error, is rethrown as a SOAP fault.
					ArrayList oJobs = m_JobService.GetAllJobs();

					Objects.Job[] oReturn;

					Objects.Job.SetArray(out oReturn, oJobs);

					return oReturn;
				}
				catch(System.Exception ex)
				{
					// Errors are encoded into a SOAP fault so clients get a structured error
					// instead of a raw exception.
					throw new ExceptionEncoder(ex).ToSoapException(this.Context);
				}
			}

			[WebMethod]
			[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
			public void ExecuteJob(string jobId)
			{
				try
				{
					// A jobId that is not a valid Guid throws here and is returned as a SOAP
					// fault; the job is not started.
					Guid id = new Guid(jobId);

					m_JobService.ExecuteJob(id);
				}
				catch(Exception ex)
				{
					throw new ExceptionEncoder(ex).ToSoapException(this.Context);
				}

			}

		#endregion
	}
}
