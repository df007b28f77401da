/*
 * Provides sign-in, sign-out and access-control-list operations as SOAP web methods. SignIn and
 * SignIn2 get a token from a core SecurityService they create per call and send it back to the
 * client as an outgoing security header. SignOut takes the header in and returns it with its
 * ticket and user id cleared. The ACL and permission methods read the header from the request,
 * convert web ACE arrays to core arrays and back through static conversion helpers, and call one
 * static core SecurityService shared by all requests. Any exception is rethrown as the SOAP
 * exception built by ExceptionEncoder.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

using Connectivity.Core.Services;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using Connectivity.Web.Services.Objects;


namespace Connectivity.Web.Services
{
	using Core = Connectivity.Core;
	/// <summary>
	/// Summary description for SecurityService.
	/// </summary>
	[WebService(Namespace="http://AutodeskDM/Services/Security/01/02/2007/")]
	public class SecurityService : WebService
	{
		#region Private fields

		/// <summary>
		/// Static and shared by every request; the ACL and permission methods use it, while the
		/// sign-in methods create their own core service.
		/// </summary>
		protected static Connectivity.Core.Services.SecurityService m_securityService = new Connectivity.Core.Services.SecurityService();
		
		protected const string m_ServiceName = "Security";
		protected const string m_ServiceSignatureChange = "01/02/2007";
		public const string	UriUID = "http://AutodeskDM/Services/Security/01/02/2007/"; 

		#endregion Private fields

		#region Public fields

		/// <summary>
		/// The binding target for all SoapHeader attributes in this class; its direction differs
		/// per method: Out for sign-in, InOut for sign-out and In for the rest.
		/// </summary>
		public Connectivity.Core.Security.SecurityHeader	securityHeader;

		#endregion Public fields

		#region Methods

		#region Infrastucture

		public SecurityService()
		{
			//CODEGEN: This call is required by the ASP.NET Web Services Designer
			InitializeComponent();
		}

		#region Component Designer generated code
		//Required by the Web Services Designer 
		private IContainer components = null;
		
		private void InitializeComponent()
		{
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components is null and never assigned here, so only base.Dispose does work.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		#endregion Component Designer generated code

		#endregion Infrastucture

		[WebMethod()]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.Out)]
		public void SignIn(string userName, string userPassword, string knowledgeVault)
		{
			try
			{
				Core.Services.SecurityService svc = new Core.Services.SecurityService();
				Token token = svc.SignIn(userName, userPassword, knowledgeVault);
				// Assigning the field is what sends the header: with Direction Out, ASP.NET writes
				// it into the SOAP response once the method returns.
				securityHeader = SecurityExtension.CreateSecurityHeader(token);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}

		}

		[WebMethod()]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.Out)]
		public void SignIn2(string userName, string userPassword)
		{
			try
			{
				Core.Services.SecurityService svc = new Core.Services.SecurityService();
				// Calls the two-argument core SignIn, with no knowledge vault argument, unlike
				// SignIn.
				Token token = svc.SignIn(userName, userPassword);
				securityHeader = SecurityExtension.CreateSecurityHeader(token);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}
		[WebMethod()]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.InOut)]
		public void SignOut()
		{
			try
			{
				// With Direction InOut the header read from the request is changed in place and
				// written back, so the client gets an empty ticket and user id 0.
				securityHeader.Ticket = "";
				securityHeader.UserId = 0;
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		#region  Security services
	
		[WebMethod()]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public ACL[] GetACLsByEntityIds(long[] entityIds)
		{
			try
			{
				// The core returns an untyped list of ACLs for the given entity ids, which
				// ACL.ToClientSideArray converts for the reply.
				ArrayList coreACLs = m_securityService.GetAccessControlListsByEntityIds(entityIds);
				return ACL.ToClientSideArray(coreACLs);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public ACL UpdateACL(long entityId, ACE[] entries)
		{
			try
			{
				// Web ACEs are turned into core ACEs first, because the core update takes only
				// core objects.
				Core.Objects.ACE[] coreACEArray = ACE.ToSrvSideArray(entries);
				Core.Objects.ACL newCoreACL = m_securityService.UpdateAccessControlList(entityId, coreACEArray);
				// A null core result gives a null reply instead of a wrapped empty ACL.
				return (newCoreACL==null)?null:new ACL(newCoreACL);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public SecurityRestriction[] GetACLUpdateRestrictions(long entityId, ACE[] entries)
		{
			try
			{
				// Takes the same inputs as UpdateACL but asks the core what restrictions such an
				// update would meet, rather than applying it.
				Core.Objects.ACE[] coreACEArray = ACE.ToSrvSideArray(entries);
				Core.Objects.SecurityRestrictions restrictions = m_securityService.GetACLUpdateRestrictions(entityId, coreACEArray);
				return SecurityRestriction.ToClientSideArray(restrictions);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}
		#endregion Security sevicces

		#region Access permissions and Groups probing

		/// <summary>
		/// Web method returns list of all available access groups
		/// </summary>
		/// <returns>
		/// List of AccessPermissionsAndGroups in instance
		/// </returns>
		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public AccessPermissionsAndGroups GetAllAccessPermissionsAndGroups()
		{
			try
			{
				// The core object holding all permissions and groups is wrapped in one web object,
				// so the reply is a single value, not an array.
				Core.Objects.AccessPermissionsAndGroups coreAG = m_securityService.GetAllAccessPermissionsAndGroups();
				AccessPermissionsAndGroups collection = new AccessPermissionsAndGroups(coreAG);
				
				return collection;
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		#endregion Access permissions and Groups



		#endregion Methods
	}
}
