/*
 * Exposes knowledge library and library partition operations as SOAP web methods. Every method
 * forwards its arguments to a static core KnowledgeLibraryService instance, created once for the
 * type and shared by all requests. Core results are wrapped in the XML-serializable classes from
 * the Objects namespace through their constructors or ToArray helpers. Any exception, including
 * one raised while wrapping, is rethrown as a SOAP fault built by ExceptionEncoder from the
 * current Context. The methods that add or delete libraries or partitions bind the incoming
 * security header; the lookup methods do not declare it.
 */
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
    /// Web Service of KnowledgeLibraryService for client applications 
    /// that require a remote interface
    /// </summary>
    [WebService(Namespace="http://AutodeskDM/Services/KnowledgeLibrary/01/02/2007/")]
    public class KnowledgeLibraryService : System.Web.Services.WebService
    {
        protected const string m_ServiceName = "KnowledgeLibrary";
        protected const string m_ServiceSignatureChange = "01/02/2007";
        /// <summary>
        /// Holds the same string as the WebService attribute's namespace, so editing one without
        /// the other makes them disagree.
        /// </summary>
        public const string UriUID = "http://AutodeskDM/Services/KnowledgeLibrary/01/02/2007/";

        // One KnowledgeLibraryService needed
        protected static Connectivity.Core.Services.KnowledgeLibraryService m_knowledgeLibraryService = new Connectivity.Core.Services.KnowledgeLibraryService();
        // A knowledge master is needed for the KnowledgeLibraryService
        protected static Connectivity.Core.Services.KnowledgeMasterService m_knowledgeMasterService = new Connectivity.Core.Services.KnowledgeMasterService();

        /// Header to store the SecurityToken 
        public SecurityHeader securityHeader;

        /// <summary>
        /// Nothing in the shown code assigns this, so it stays null and Dispose skips it.
        /// </summary>
        private IContainer components;

        public KnowledgeLibraryService()
        {
            //CODEGEN: This call is required by the ASP.NET Web Services Designer
            InitializeComponent();
        }

        /// <summary>
        /// ASP.NET fills securityHeader from the request's SOAP header before the body runs. The
        /// new core library is wrapped by the KnowledgeLibrary constructor, which throws
        /// XmlSerializeException if the core call returns null.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary AddKnowledgeLibrary (
            string libraryName, Guid libraryGuid, string partitionId)
        {
            try
            {
                return (new Connectivity.Web.Services.Objects.KnowledgeLibrary(
                    m_knowledgeLibraryService.AddKnowledgeLibrary(libraryName, libraryGuid, partitionId)));
            }
            catch(Exception ex)
            {
                // This is the only method here that passes true as a second argument to
                // ToSoapException; the others use the one-argument form.
                throw new ExceptionEncoder(ex).ToSoapException(Context, true);
            }
        }

		
        /// <summary>
        /// Deletes by numeric id, with the security header bound. Nothing is returned, so success
        /// is only signalled by the absence of a fault.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteLibraryById(long libraryId)
		{
			try
			{
                m_knowledgeLibraryService.DeleteKnowledgeLibrary(libraryId);
			}
			catch(Exception ex)
			{
				throw new ExceptionEncoder(ex).ToSoapException(Context);
			}
		}
		

        /// <summary>
        /// Calls the string overload of DeleteKnowledgeLibrary, chosen by the argument type, so the
        /// lookup is by name rather than by id.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteLibraryByName(string libraryName)
		{
			try
			{
				m_knowledgeLibraryService.DeleteKnowledgeLibrary(libraryName);
            }
			catch(Exception ex)
			{
				throw new ExceptionEncoder(ex).ToSoapException(Context);
			}
        }

      
        /// <summary>
        /// ToArray returns null rather than an empty array when the core list is null or empty, and
        /// keeps null entries as null elements, so clients must handle both.
        /// </summary>
        [WebMethod]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary[] GetAllKnowledgeLibraries()
        {
            try
            {
                return Connectivity.Web.Services.Objects.KnowledgeLibrary.ToArray(
                    m_knowledgeLibraryService.GetAllKnowledgeLibraries());
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }

       
        /// <summary>
        /// The id array goes to the core unchanged. Results follow the same null-on-empty rule as
        /// GetAllKnowledgeLibraries.
        /// </summary>
        [WebMethod]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary[] FindKnowledgeLibrariesByIds(long[] ids)
        {
            try
            {
                return Connectivity.Web.Services.Objects.KnowledgeLibrary.ToArray(
                    m_knowledgeLibraryService.FindKnowledgeLibrariesByIds(ids));
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }


        /// <summary>
        /// Both the guid array and the partition id go to the core unchanged. How the core combines
        /// them is decided there, not in this method.
        /// </summary>
        [WebMethod]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary[] FindKnowledgeLibraries(Guid[] libguids, string partitionId)
        {
            try
            {
                return Connectivity.Web.Services.Objects.KnowledgeLibrary.ToArray(
                    m_knowledgeLibraryService.FindKnowledgeLibraries(libguids, partitionId));
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }


        /// <summary>
        /// Returns null when no library in the given partition is found.
        /// </summary>
        [WebMethod]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary[] FindKnowledgeLibrariesByPartitionId(string partitionId)
        {
            try
            {
                return Connectivity.Web.Services.Objects.KnowledgeLibrary.ToArray(
                    m_knowledgeLibraryService.FindKnowledgeLibrariesByPartitionId(partitionId));
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }
       
       
        /// <summary>
        /// Looks up libraries by name. The empty-result and null-entry rules are those of
        /// KnowledgeLibrary.ToArray.
        /// </summary>
        [WebMethod]
        public Connectivity.Web.Services.Objects.KnowledgeLibrary[] FindKnowledgeLibrariesByNames(string[] libnames)
        {
            try
            {
                return Connectivity.Web.Services.Objects.KnowledgeLibrary.ToArray(
                    m_knowledgeLibraryService.FindKnowledgeLibrariesByNames(libnames));
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }


        /// <summary>
        /// The SiteCompat constructor throws if the core returns null. Product and facility arrays
        /// are filled only when the status is not EqualToSystem.
        /// </summary>
        [WebMethod]
        public SiteCompat GetSiteCompatibilityWithKnowledgeLibrary(string libName)
        {
            try
            {
                Connectivity.Core.Util.CompatibilityData cData = m_knowledgeLibraryService.GetSiteCompatibilityWithKnowledgeLibrary(libName);
                return new SiteCompat(cData);
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }


        /// <summary>
        /// Registers a partition under an id and display name, with the security header bound.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void AddLibraryPartition(string partitionId, string partitionDisplayName)
        {
            try
            {
                m_knowledgeLibraryService.AddLibraryPartition(partitionId, partitionDisplayName);
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }

      
        /// <summary>
        /// Links two partitions in the order given. The pair is stored by the core, and
        /// GetAllLibraryPartitions later reports it in the partitions' UpdateAssocArray.
        /// </summary>
        [WebMethod]
        [SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void AddLibraryPartitionUpdateAssociation(string fromPartitionId, string toPartitionId)
        {
            try
            {
                m_knowledgeLibraryService.AddLibraryPartitionUpdateAssociation(fromPartitionId, toPartitionId);
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
        }

        
        /// <summary>
        /// Returns null when there are no partitions, and keeps null entries as null elements.
        /// </summary>
        [WebMethod]
        public LibraryPartition[] GetAllLibraryPartitions()
        {
            try
            {
                return LibraryPartition.ToArray(m_knowledgeLibraryService.GetAllLibraryPartitions());
            }
            catch(Exception ex)
            {
                throw new ExceptionEncoder(ex).ToSoapException(Context);
            }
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
            // Only managed components are released, and only on an explicit dispose. The base
            // class is always called afterwards.
            if(disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
    }
}
