using System;
using System.Collections;
using System.Collections.Specialized;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.ComponentModel;
using Connectivity.Content.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Web.Services.Objects.TOC;
using Connectivity.Web.Core.Services;
using System.Xml;

namespace Connectivity.Web.Services
{
	/// <summary>
	/// Summary description for ContentService.
	/// </summary>
	[WebService(Namespace="http://AutodeskDM/Services/ContentService/01/02/2007/")]
	public class ContentService : System.Web.Services.WebService
	{
		protected const string m_ServiceName = "ContentService";
		protected const string m_ServiceSignatureChange = "01/02/2007";
		/// <summary>
		/// Must match the Namespace in the WebService attribute above; clients bind to this URI, so
		/// changing either one breaks existing callers.
		/// </summary>
		public const string UriUID = "http://AutodeskDM/Services/ContentService/01/02/2007/";
		/// <summary>
		/// Filled in by ASP.NET from the incoming SOAP header on each method that names it in a
		/// SoapHeader attribute. These fields are not read here.
		/// </summary>
		public SecurityHeader securityHeader;
		public KnowledgeLibraryHeader knowledgeLibraryHeader;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// One instance, shared by every request and every instance of this web service class,
		/// because it is static. Any state it keeps is common to all concurrent calls.
		/// </summary>
		protected static Connectivity.Content.Services.ContentService contentService = new Connectivity.Content.Services.ContentService();

		public ContentService()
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
			// components stays null because InitializeComponent adds nothing, so this branch does
			// nothing until designer components are added.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		#endregion



		#region BaseServiceMethods

		/// <summary>
		/// Gets the ID of the current Library.
		/// </summary>
		/// <returns>System.Guid</returns>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public System.Guid GetLibraryId()
		{
			// Each web method wraps its call the same way. Any exception is turned into a
			// SoapException through ExceptionEncoder, so clients always get a SOAP fault and never
			// a raw .NET exception.
			try
			{				return contentService.GetLibraryId();			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets the LibraryInfo of the current Library.
		/// </summary>
		/// <returns>LibraryInfo</returns>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.LibraryInfo GetLibraryInfo()
		{
			try
			{				Connectivity.Content.Objects.LibraryInfo info = contentService.GetLibraryInfo();
				// A null from the service is passed on as null, not wrapped in an empty object.
				return (info == null ? null : new Connectivity.Web.Services.Objects.LibraryInfo(info));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Updates the LibraryInfo of the current Library to specified value.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.LibraryInfo UpdateLibraryInfo(Connectivity.Web.Services.Objects.LibraryInfo info)
		{
			// Unlike GetLibraryInfo, there is no null check on the result of the update, so the
			// wrapper constructor receives whatever the service returns.
			try
			{				Connectivity.Content.Objects.LibraryInfo updatedInfo = Connectivity.Web.Services.Objects.LibraryInfo.ToServiceObject(info); 				return new Connectivity.Web.Services.Objects.LibraryInfo(contentService.UpdateLibraryInfo(updatedInfo));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Platform use only.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void Clear()
		{
			try
			{				contentService.Clear(); 			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		#endregion

		#region IPublish Methods

		/// <summary>
		/// Add a new "Home Grown" Family to the library.
		/// </summary>
		/// <param name="aspects">The aspects of the new family.</param>
		/// <param name="aspectBlobs">The data of each aspect, in the same order
		/// as the aspects.</param>
		/// <returns>The family that was added.</returns>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Family AddFamily(string lang, Guid id, Connectivity.Web.Services.Objects.FamilyAspect[] aspects, byte[][] aspectBlobs)
		{
			try
			{				Connectivity.Content.Objects.FamilyAspect[] svcAspects = Connectivity.Web.Services.Objects.FamilyAspect.ToServiceArray(aspects);
				// Blobs are attached only when the two arrays have the same, non-zero length; a
				// null, empty or mismatched aspectBlobs array leaves every aspect's Data as
				// ToServiceArray set it, with no error raised. Blob i goes to aspect i, so callers
				// must keep both arrays in the same order.
				if (aspectBlobs != null  &&  aspectBlobs.Length > 0  &&  aspectBlobs.Length == aspects.Length)
				{
					for (int i = 0;  i < aspects.Length;  i++)
						svcAspects[i].Data = aspectBlobs[i];
				}

				return new Connectivity.Web.Services.Objects.Family(contentService.AddFamily(lang, id, svcAspects));
			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Adds a family of another library to this library.
		/// </summary>
		/// <param name="libraryId">The ID of the libary containing the family.
		/// </param>
		/// <param name="familyId">The ID of the family to add.</param>
		/// <returns>The copy of the family that was added.</returns>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Family AddDerivedFamily(long libraryId, Guid familyId)
		{
			try
			{				return new Connectivity.Web.Services.Objects.Family(contentService.AddDerivedFamily(libraryId, familyId)); 			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		///<summary>
		/// Updates the aspects of the given family revision.
		///</summary>
		/// <param name="aspects">The new aspects of the family.</param>
		/// <param name="aspectBlobs">The data of each aspect, in the same order
		/// as the aspects.</param>
		/// <returns>The updated family.</returns>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Family UpdateFamily(string lang, Guid id, Guid revisionId, Connectivity.Web.Services.Objects.FamilyAspect[] aspects, byte[][] aspectBlobs)
		{
			try
			{				Connectivity.Content.Objects.FamilyAspect[] svcAspects = Connectivity.Web.Services.Objects.FamilyAspect.ToServiceArray(aspects);
				// Same pairing rule as in AddFamily: blob i goes to aspect i only when the lengths
				// match and are non-zero; otherwise the aspects are passed on without the blob
				// data and no error is raised.
				if (aspectBlobs != null  &&  aspectBlobs.Length > 0  &&  aspectBlobs.Length == aspects.Length)
				{
					for (int i = 0;  i < aspects.Length;  i++)
						svcAspects[i].Data = aspectBlobs[i];
				}

				return new Connectivity.Web.Services.Objects.Family(contentService.UpdateFamily(lang, id, revisionId, svcAspects));			}
			catch(Exception e)			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Adds a new aspect to the family.
		/// </summary>
		/// <param name="index">The index of the aspect; an empty index is passed
		/// on as null.</param>
		/// <param name="format">The format of the data.</param>
		/// <param name="data">The data of the aspect.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void AddFamilyAspect(Guid internalName, Guid revisionId, string aspect, string index, string format, byte[] data)
		{
			// An empty string and null both reach the content service as null, so a client that
			// cannot send a null string can send "" to mean no index.
			try
			{				if (index == null || index == string.Empty)
					index = null;

				contentService.AddFamilyAspect(internalName, revisionId, aspect, index, format, data);
			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets the version identifier of the given object.
		/// </summary>
		/// <param name="idObject">The ID of the object.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Guid GetObjectVersion(Guid idObject, string strTypeNamespace, string strType)
		{
			try
			{				return contentService.GetObjectVersion(idObject, strTypeNamespace, strType);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets an aspect of a family.
		/// </summary>
		/// <param name="familyId">The ID of the family.</param>
		/// <param name="aspectName">The name of the aspect.</param>
		/// <param name="index">The index of the aspect.</param>
		/// <param name="data">Receives the data of the aspect.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.FamilyAspect GetFamilyAspect(Guid familyId, string aspectName, string index, out byte[] data)
		{
			try
			{				Connectivity.Content.Objects.FamilyAspect aspect = contentService.GetFamilyAspect(familyId, aspectName, index);
				// The blob travels in the out parameter rather than inside the returned wrapper
				// object. If the service returns null, this line throws and the failure reaches
				// the client as a SOAP fault.
				data = aspect.Data;

				return new Connectivity.Web.Services.Objects.FamilyAspect(aspect);
			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}


		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Guid GetObjectDataVersion(Guid idObject, string strTypeNamespace, string strType, string strDataNamespace, string strAspect, string strIndex)
		{
			try
			{				return contentService.GetObjectDataVersion(idObject, strTypeNamespace, strType, strDataNamespace, strAspect, strIndex);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets the IPublish aspects associated with a given object
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public string[] GetObjectDataAspects(Guid idObject, string strTypeNamespace, string strTypeName, string strDataNamespace)
		{
			try
			{				return contentService.GetObjectDataAspects(idObject, strTypeNamespace, strTypeName, strDataNamespace);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets the data indexes of an aspect of a given object
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public string[] GetObjectDataIndexes(Guid idObject, string strTypeNamespace, string strTypeName, string strDataNamespace, string strDataAspect)
		{
			try
			{				return contentService.GetObjectDataIndexes(idObject, strTypeNamespace, strTypeName, strDataNamespace, strDataAspect);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.FamilyAspect[] GetAllFamilyAspects(Guid familyId, out byte[][] aspectBlobs)
		{
			try
			{
				// Assigned before the call so the out parameter is set on every normal return; it
				// stays null when the family has no aspects or the service returns null.
				aspectBlobs = null;
				ArrayList familyAspects = contentService.GetAllFamilyAspects(familyId);
				if (familyAspects != null  &&  familyAspects.Count > 0)
				{
					// One blob per aspect, in the same order, so aspectBlobs[i] belongs to the
					// i-th element of the returned array. For three aspects this gives three
					// blobs, indexes 0 to 2.
					aspectBlobs = new byte[familyAspects.Count][];
					for (int i = 0;  i < familyAspects.Count;  i++)
					{
						Connectivity.Content.Objects.FamilyAspect aspect = (Connectivity.Content.Objects.FamilyAspect) familyAspects[i];
						aspectBlobs[i] = aspect.Data;
					}
				}

				return Connectivity.Web.Services.Objects.FamilyAspect.ToArray(familyAspects);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		///	Deletes the object with the specified id.
		/// </summary>
		/// <param name="idObject">The ID of the object.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void DeleteObject(Guid idObject)
		{
			try
			{				contentService.DeleteObject(idObject);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void DeleteObjectData(Guid idObject, string strTypeNamespace, string strType, string strDataNamespace, string strAspect, string strIndex)
		{
			try
			{				contentService.DeleteObjectData(idObject, strTypeNamespace, strType, strDataNamespace, strAspect, strIndex);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		#endregion


		#region Search Methods

		/// <summary>
		/// Runs a search given as XML and returns the results as XML.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public XmlNode Search(XmlNode searchXML)
		{
			try
			{				return contentService.Search(searchXML);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Takes in a search query object and returns matching families.
		/// </summary>
		/// <param name="query">The query.</param>
		/// <param name="recurse">Look in child categories?</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public XmlNode Search2(Connectivity.Web.Services.Objects.ContentQuery query, bool recurse)
		{
			try
			{				Connectivity.Content.Objects.ContentQuery newQuery = Connectivity.Web.Services.Objects.ContentQuery.ToServiceObject(query);
				return contentService.Search2(newQuery, recurse);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}
		#endregion

		#region Category Methods
		/// <summary>
		/// Gets the category domains.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Domain[] GetCategoryDomains()
		{
			try
			{				Connectivity.Content.Objects.Domain[] svcDomains = contentService.GetCategoryDomains();
				// Null from the service stays null, so callers must tell "no domains returned"
				// apart from an empty array.
				return (svcDomains == null  ?  null : Connectivity.Web.Services.Objects.Domain.ToArray(svcDomains));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.CategoryIcon[] FindCategoryIcons(Guid[] categoryIds)
		{
			try
			{				return Connectivity.Web.Services.Objects.CategoryIcon.ToArray(contentService.FindCategoryIcons(categoryIds));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public long AddCategoryDomain(string domainName, bool hidden)
		{
			try
			{				return contentService.AddCategoryDomain(domainName, hidden);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void AddCategory(string domainName, Connectivity.Web.Services.Objects.Category wsCat, Guid parentCatName)
		{
			try
			{				Connectivity.Content.Objects.Category svcCat = Connectivity.Web.Services.Objects.Category.ToServiceObject(wsCat);
				contentService.AddCategory(domainName, svcCat, parentCatName);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Adds a list of categories to the given domain.
		/// </summary>
		/// <param name="domainName">The domain of the categories.</param>
		/// <param name="wsCats">The categories to add.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void AddCategories(string domainName, Connectivity.Web.Services.Objects.CategoryList wsCats)
		{
			try
			{				Connectivity.Content.Objects.CategoryList svcCats = Connectivity.Web.Services.Objects.CategoryList.ToServiceObject(wsCats);
				contentService.AddCategories(domainName, svcCats);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Guid GetCategoriesVersion(string strDomain)
		{
			try
			{				return contentService.GetCategoriesVersion(strDomain);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Category GetCategory(string domainName, string categoryName, string strLanguage, bool getParams, bool getSubcats, bool getAttributes)
		{
			try
			{				Connectivity.Content.Objects.Category svcCat = contentService.GetCategory(domainName, categoryName, strLanguage, getParams, getSubcats, getAttributes);
				// Null passes through when the category is not found by the service; the client
				// receives a null result rather than a fault.
				return (svcCat == null  ?  null : new Connectivity.Web.Services.Objects.Category(svcCat));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.CategoryList GetCategories(string strDomain, string strLanguage)
		{
			try
			{				Connectivity.Content.Objects.CategoryList svcCats = contentService.GetCategories(strDomain, strLanguage);
				// Null passes through unchanged, in the same way as in GetCategory.
				return (svcCats == null  ?  null : new Connectivity.Web.Services.Objects.CategoryList(svcCats));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Deletes a category from the given domain.
		/// </summary>
		/// <param name="categoryName">The name of the category.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void DeleteCategory(string domainName, string categoryName)
		{
			try
			{				contentService.DeleteCategory(domainName, categoryName);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Updates the display names, icon and attributes of a category.
		/// </summary>
		/// <param name="internalName">internal name of the category.</param>
		/// <param name="displayNames">display names per language</param>
		/// <param name="attributes">attributes of the category</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void UpdateCategory(string domainName, Guid internalName, Connectivity.Web.Services.Objects.LocalizedName[] displayNames, string icon, Connectivity.Web.Services.Objects.Category.CategoryAttribute[] attributes)
		{
			try
			{				Connectivity.Content.Objects.LocalizedNameDictionary names = null;
				// A null displayNames array passes null to the service, while an empty array
				// passes an empty dictionary. These two cases can mean different things to the
				// content service.
				if (displayNames != null)
				{
					names = new Connectivity.Content.Objects.LocalizedNameDictionary();
					// The language IDs go in as dictionary keys, so the Add call may throw on a
					// duplicate language; that exception then comes back as a SOAP fault.
					for (int i = 0;  i < displayNames.Length;  i++)
						names.Add(displayNames[i].LanguageId, displayNames[i].Name);
				}

				StringDictionary attribs = null;
				// Unlike displayNames, both null and empty attribute arrays become null here, so
				// an empty array cannot be used to send an empty attribute set.
				if (attributes != null  &&  attributes.Length > 0)
				{
					attribs = new StringDictionary();
					// StringDictionary keys are compared without regard to case, so names that
					// differ only in case are duplicates; Add throws on a duplicate, and the whole
					// update is rejected.
					for (int i = 0;  i < attributes.Length;  i++)
						attribs.Add(attributes[i].Name, attributes[i].Value);
				}

				contentService.UpdateCategory(domainName, internalName, names, icon, attribs);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Adds a new parameter to a category's parameter list.
		/// </summary>
		/// <param name="internalName">The category's internal name.</param>
		/// <param name="param">New parameter.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void AddCategoryParameter(string domainName, Guid internalName, Connectivity.Web.Services.Objects.CategoryParameter param)
		{
			try
			{				Connectivity.Content.Objects.CategoryParameter svcParam = Connectivity.Web.Services.Objects.CategoryParameter.ToServiceObject(param);
				contentService.AddCategoryParameter(domainName, internalName, svcParam);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Deletes a parameter of the given category.
		/// </summary>
		/// <param name="internalName">The category's internal name.</param>
		/// <param name="paramInternalName">The parameter's internal name.</param>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void DeleteCategoryParameter(string domainName, Guid internalName, Guid paramInternalName)
		{
			try
			{				contentService.DeleteCategoryParameter(domainName, internalName, paramInternalName);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		#endregion

		#region Version Methods
		/// <summary>
		/// Gets the version of the table of contents.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Guid GetTableOfContentsVersion()
		{
			try
			{				return contentService.GetTableOfContentsVersion();			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Gets the table of contents in the given language.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public XmlNode GetTableOfContents(string lang)
		{
			try
			{				return contentService.GetTableOfContents(lang);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.TOC.TableOfContents GetTableOfContents2(string lang)
		{
			try
			{				return new TableOfContents(contentService.GetTableOfContents2(lang));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Only the security header is declared here. Without the library header this call is not
		/// tied to a single current library, which fits merging the tables of contents from the
		/// libraryIds passed in.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.TOC.TableOfContents GetMergedTableOfContents(string lang, long[] libraryIds)
		{
			try
			{				return new TableOfContents(contentService.GetMergedTableOfContents(lang, libraryIds));			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}
		
		/// <summary>
		/// Tells whether the library needs an update.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public bool NeedsUpdate()
		{
			try
			{				return contentService.NeedsUpdate();			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Returns dirty families
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public Connectivity.Web.Services.Objects.Family[] GetAllDirtyFamilies()
		{
			try
			{				ArrayList derivedFamilies = contentService.GetAllDirtyFamilies();

				// The list from the service holds derived families, and it is converted with the
				// derived-aware helper, not ToArray.
				return Connectivity.Web.Services.Objects.Family.ToServiceArrayFromDerived(derivedFamilies);			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}

		/// <summary>
		/// Completes an update of the library.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader",Direction=SoapHeaderDirection.In)]
		[SoapHeader("knowledgeLibraryHeader",Direction=SoapHeaderDirection.In)]
		public void CompleteUpdate()
		{
			try
			{				contentService.CompleteUpdate();			}
			catch(Exception e)
			{				throw new ExceptionEncoder(e).ToSoapException(Context); 			}
		}


		#endregion
	}
}
