/*
 * Builds report requests and passes them to the reporting service. A lazily created service is
 * cached together with the security context it was built with. Each use of ReportingServices goes
 * through ReportingService, which checks the cached context against the current connection's
 * context. GenerateReport turns the caller's search conditions into file search conditions,
 * looking up each property key in the component property provider's definitions. It then forwards
 * everything to the gateway. The template file, folder and properties methods forward straight to
 * the same gateway.
 */
using System;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Reporting;
using Connectivity.Application.VaultBase;
using ConnectivityServices = Connectivity.Services;
using ReportingFile = Connectivity.Services.Document.File;
using ReportingSearchCondition = Connectivity.Services.Document.File.SearchCondition;


namespace Connectivity.Explorer.Component
{
	public class Reporting
	{
		static Connectivity.Services.Reporting.Service m_reportingService;
		static SecurityContext m_securityContext;

		private static void BeginCall(object sender, EventArgs e)
		{
		}

		public static ReportServiceGateway ReportingServices
		{
			get { return ReportingService.ReportingServices; }
		}

		internal static Connectivity.Services.Reporting.Service ReportingService
		{
			get
			{
				SecurityContext localSecurityContext = VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext;

				// A new service is built on first use, and again whenever the connection's
				// security context is not the one cached. This keeps the service matched to the
				// context it was created with.
				if(m_reportingService == null || m_securityContext != localSecurityContext)
				{
					m_securityContext = localSecurityContext;
					m_reportingService = new Connectivity.Services.Reporting.Service(m_securityContext);
					m_reportingService.BeginCall = new EventHandler(BeginCall);
				}
				return m_reportingService;
			}
		}

		public static void GenerateReport(long reportTemplateFileId, long componentId, InputTemplateProperty[] inputTemplatePropArray, string sortColumn, bool isAscending, 
			SearchCondition[] searchConditions, string downloadToPath, string fileName)
		{
		
			// When no search conditions are passed, this stays null and the service receives null,
			// not an empty array.
			ReportingSearchCondition[] reportingSearchConditions = null;

			if (searchConditions != null)
			{
				// Get the property provider for the component
				PropertyProvider provider = ExplorerApp.PropertyManager.GetProviderCache(typeof(ProductComponent));			
				reportingSearchConditions = new ReportingSearchCondition[searchConditions.Length];
				for (int i =0; i < searchConditions.Length; i++)
				{
					reportingSearchConditions[i] = new ReportingSearchCondition();
					// Property and property-set IDs are fixed at "0". The property is identified
					// by PropertyDefinitionID, set below.
					reportingSearchConditions[i].PropertyID = "0";
					reportingSearchConditions[i].PropertySetID = "0";
					// The condition's Type enum value is passed through as a numeric search
					// operator.
					reportingSearchConditions[i].SearchOperator = (long) searchConditions[i].Type;
                    
					PropertyDefinition def = null;
					// The definition lookup runs only for a non-null key. A null key, or a key
					// with no matching definition, leaves def null.
					if (searchConditions[i].PropertyKey != null)
					{
						def = provider.Definitions[searchConditions[i].PropertyKey];// definitions with primary key default definitionid is returned 
					}
					if (def != null)
					{
						reportingSearchConditions[i].PropertyDefinitionID = def.Id;
						reportingSearchConditions[i].ValueType =  def.DataType;
					}
					else
					{
						// The fallback for a missing definition is definition ID 0 with value type
						// "any".
						reportingSearchConditions[i].PropertyDefinitionID = 0;
						reportingSearchConditions[i].ValueType = "any";

					}

					// With a null Value, SearchText is left at the default of a freshly
					// constructed condition.
					if (searchConditions[i].Value != null)
					{
						reportingSearchConditions[i].SearchText=  searchConditions[i].Value;
					}
				}
			}

			ReportingServices.GenerateReport(reportTemplateFileId, componentId, inputTemplatePropArray, sortColumn, isAscending, 
				reportingSearchConditions, downloadToPath , fileName);		
		}

		public static ReportingFile[] GetReportTemplateFiles()
		{
			return ReportingServices.GetTemplateFiles();
		}

		public static ConnectivityServices.Document.Folder GetReportTemplateFolder()
		{
			return ReportingServices.GetReportTemplateFolder();
		}

		public static void SetReportTemplateFolder(long folderId)
		{
			ReportingServices.SetReportTemplateFolder(folderId);
		}

		public static ReportTemplateProperties GetReportTemplateProperties(long templateFileId)
		{
			return ReportingServices.GetReportTemplateProperties(templateFileId);
		}
	}
}
