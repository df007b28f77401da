/*
 * Exposes knowledge vault master and vault management operations as SOAP web methods that forward
 * to two core services. The core vault and master services are static, so one instance of each is
 * shared by every request handled in the application domain. Master-level methods take database
 * credentials as parameters, grant database admin rights on the current principal before the call
 * and revoke them in a finally block. Each method turns any exception into a SOAP exception
 * through ExceptionEncoder, and only AddKnowledgeVault has the security header bound.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Schema;
using System.Xml.Serialization;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using Connectivity.Web.Services.Objects;

namespace Connectivity.Web.Services
{
	using Core = Connectivity.Core;
	[WebService(Namespace="http://AutodeskDM/Services/KnowledgeVault/01/02/2007/")]
	public class KnowledgeVaultService : System.Web.Services.WebService
	{
		#region Web service declarations

		protected const string m_ServiceName = "KnowledgeVault";
		/// <summary>
		/// Signature date matching the one in the service namespace and UriUID.
		/// </summary>
		protected const string m_ServiceSignatureChange = "01/02/2007";

		/// <summary>
		/// Created once when the class is first used and reused by every request, since ASP.NET
		/// builds a new web service object per call; any state these core objects keep is therefore
		/// shared across concurrent requests.
		/// </summary>
		protected static Core.Services.KnowledgeVaultService m_knowledgeVaultService = new Core.Services.KnowledgeVaultService();
		protected static Core.Services.KnowledgeMasterService m_knowledgeMasterService = new Core.Services.KnowledgeMasterService();

		/// <summary>
		/// Unique identifier for this service and its sole purpose is to name the space
		/// by which its methods are entered (namespace)
		/// </summary>
		public const string UriUID = "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/";

		/// <summary>
		/// Identifying account data received as a SOAP header.
		/// </summary>
		public Core.Security.SecurityHeader securityHeader;

		private System.ComponentModel.IContainer components;

		public KnowledgeVaultService()
		{InitializeComponent();}

		#endregion
		#region KnowledgeVault Service Functions

		[WebMethod]
		public void CreateKnowledgeVaultMaster(string dbUser, string dbPassword)
		{
			// Granting admin rights sits inside the try so that the finally block revokes them
			// even if granting or creating the master fails.
			try
			{
				// register admin level identity
				Core.Security.SystemPrincipal.CurrentPrincipal.AllowDatabaseAdmin(new DatabaseAuth(dbUser, dbPassword));
				m_knowledgeMasterService.CreateKnowledgeVaultMaster();
			}
			catch (Exception e)
			{
				// Failures are rethrown as SOAP exceptions so clients receive a SOAP fault; the
				// admin methods and AddKnowledgeVault pass true as a second argument, the
				// read-only queries do not.
				throw new ExceptionEncoder(e).ToSoapException(Context, true);
			}
			finally
			{
				//Revoke admin level identity
				Core.Security.SystemPrincipal.CurrentPrincipal.RevokeDatabaseAdmin();
			}
		}

		[WebMethod]
		public bool DoesKnowledgeVaultMasterExist(string dbUser, string dbPassword)
		{
			try
			{
				Core.Security.SystemPrincipal.CurrentPrincipal.AllowDatabaseAdmin(new DatabaseAuth(dbUser, dbPassword));
				// The return value is computed while admin rights are held; the finally block
				// revokes them before the result reaches the caller.
				return m_knowledgeMasterService.DoesKnowledgeVaultMasterExist();
			}
			catch (Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context, true);
			}
			finally
			{
				Core.Security.SystemPrincipal.CurrentPrincipal.RevokeDatabaseAdmin();
			}
		}
		#region Vault Management
		/// <summary>
		/// Only this method binds securityHeader, so the incoming security SOAP header is
		/// deserialized into that field for this call alone.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public KnowledgeVault AddKnowledgeVault(string vaultName)
		{
			try
			{return new KnowledgeVault(m_knowledgeVaultService.AddKnowledgeVault(vaultName));}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context, true);}
		}

		[WebMethod]
		public SiteCompat GetSiteCompatibilityWithKnowledgeMaster()
		{
			try
			{			
				// Asks the master service how compatible this site is, then wraps the core
				// CompatibilityData in the serializable SiteCompat.
				Core.Util.CompatibilityData srvSideSiteCompat = m_knowledgeMasterService.GetSiteCompatibilityWithKnowledgeMaster();
				return new SiteCompat(srvSideSiteCompat);
			}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

		[WebMethod]
		public SiteCompat GetSiteCompatibilityWithKnowledgeVault(string vaultName)
		{
			try
			{			
				Core.Util.CompatibilityData srvSideSiteCompat = m_knowledgeVaultService.GetSiteCompatibilityWithKnowledgeVault(vaultName);
				return new SiteCompat(srvSideSiteCompat);
			}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

		/// <summary>
		/// KnowledgeVault.ToArray converts the core result into the serializable array returned to
		/// the client.
		/// </summary>
		[WebMethod]
		public KnowledgeVault[] GetAllKnowledgeVaults()
		{
			try
			{return KnowledgeVault.ToArray(m_knowledgeVaultService.GetAllKnowledgeVaults());}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

		[WebMethod]
		public KnowledgeVault GetKnowledgeVaultById(long id)
		{
			try
			{return new KnowledgeVault(m_knowledgeVaultService.GetKnowledgeVaultById(id));}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

		[WebMethod]
		public KnowledgeVault[] GetKnowledgeVaultsByIds(long[] ids)
		{
			try
			{return KnowledgeVault.ToArray(m_knowledgeVaultService.GetKnowledgeVaultsByIds(ids));}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

        /// <summary>
        /// Returns information about the KnowledgeVault that matches the given name.
        /// </summary>
		[WebMethod]
		public KnowledgeVault GetKnowledgeVaultByName(string name)
		{
			try
			{return new KnowledgeVault(m_knowledgeVaultService.GetKnowledgeVaultByName(name));}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
		}

        /// <summary>
        /// Returns information about the KnowledgeVaults that match the given names.
        /// </summary>
		[WebMethod]
		public KnowledgeVault[] GetKnowledgeVaultsByNames(string[] names)
		{
			try
			{return KnowledgeVault.ToArray(m_knowledgeVaultService.GetKnowledgeVaultsByNames(names));}
			catch (Exception e)
			{throw new ExceptionEncoder(e).ToSoapException(Context);}
        }

        /// <summary>
        /// Passes through the core vault service's maximum file size without conversion.
        /// </summary>
        [WebMethod]
        public long GetMaximumFileSize()
        {
            try
            {
                return m_knowledgeVaultService.GetMaximumFileSize();
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// Updates the database logins.
        /// Accepts database admin credentials in method params.
        /// </summary>
        [WebMethod]
        public void UpdateDatabaseLogins(string dbUser, string dbPassword)
        {
            // Same grant-call-revoke pattern as CreateKnowledgeVaultMaster: credentials come as
            // parameters, admin rights are granted inside the try and always revoked in finally,
            // here around refreshing the SQL logins.
            try
            {
                // register admin level identity
                Core.Security.SystemPrincipal.CurrentPrincipal.AllowDatabaseAdmin(new DatabaseAuth(dbUser, dbPassword));

                m_knowledgeMasterService.UpdateSQLLogins();
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context, true);
            }
            finally
            {
                //Revoke admin level identity
                Core.Security.SystemPrincipal.CurrentPrincipal.RevokeDatabaseAdmin();
            }
        }

		#endregion
		#endregion
		#region Component Designer generated code
		private void InitializeComponent()
		{}
		/// <summary>
		/// Disposes the designer container only when called with disposing true and the container
		/// is set; InitializeComponent never assigns it here.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}
		#endregion
	}
}
