// Stand-in for the reporting service (Connectivity.Services.Reporting, a server not in the repo): templates are text files in a vault folder, reports are tab-separated files written locally.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Services.Reporting
{
	public class ReportTemplateProperty
	{
		public string Name { get; set; }
	}

	public class InputTemplateProperty
	{
		public string Name { get; set; }
		public string Value { get; set; }
	}

	public class ReportTemplateProperties
	{
		public InputTemplateProperty[] InputProperties { get; set; }
		public ReportTemplateProperty[] SelectProperties { get; set; }
		public ReportTemplateProperty[] DetailProperties { get; set; }
	}

	/// <summary>The reporting calls of a session.</summary>
	public class Service
	{
		public Service(SecurityContext securityContext)
		{
			ReportingServices = new ReportServiceGateway(securityContext, this);
		}

		public EventHandler BeginCall { get; set; }
		public ReportServiceGateway ReportingServices { get; private set; }
	}

	/// <summary>
	/// Templates: the files of the report template folder (its id kept per vault in a local
	/// settings file); a template's lines "input:Name", "select:Name", "detail:Name" name its
	/// properties. A report is a tab-separated file of the template's name, the component, the
	/// inputs, the sort and the filters.
	/// </summary>
	public class ReportServiceGateway
	{
		private readonly SecurityContext m_securityContext;
		private readonly Service m_service;

		internal ReportServiceGateway(SecurityContext securityContext, Service service)
		{
			m_securityContext = securityContext;
			m_service = service;
		}

		private Service<Purge.Restriction> Documents
		{
			get
			{
				if (m_service.BeginCall != null)
					m_service.BeginCall(this, EventArgs.Empty);
				return new Service<Purge.Restriction>(m_securityContext);
			}
		}

		private string SettingsFile
		{
			get
			{
				string dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Connectivity", "Reporting");
				Directory.CreateDirectory(dir);
				return Path.Combine(dir, (m_securityContext.RemoteHost ?? "server").Replace(':', '_') + ".templatefolder");
			}
		}

		public Folder GetReportTemplateFolder()
		{
			if (!System.IO.File.Exists(SettingsFile))
				return null;
			long id = long.Parse(System.IO.File.ReadAllText(SettingsFile).Trim());
			return Documents.FolderServices.GetFolder(id);
		}

		public void SetReportTemplateFolder(long folderId)
		{
			System.IO.File.WriteAllText(SettingsFile, folderId.ToString());
		}

		public File[] GetTemplateFiles()
		{
			Folder folder = GetReportTemplateFolder();
			if (folder == null)
				return new File[0];
			ArrayList files = Documents.FolderServices.GetFiles(folder, File.Attributes.None);
			return (File[])files.ToArray(typeof(File));
		}

		public ReportTemplateProperties GetReportTemplateProperties(long templateFileId)
		{
			List<InputTemplateProperty> inputs = new List<InputTemplateProperty>();
			List<ReportTemplateProperty> selects = new List<ReportTemplateProperty>();
			List<ReportTemplateProperty> details = new List<ReportTemplateProperty>();
			foreach (string line in ReadTemplate(templateFileId))
			{
				int colon = line.IndexOf(':');
				if (colon < 0)
					continue;
				string kind = line.Substring(0, colon).Trim().ToLowerInvariant();
				string name = line.Substring(colon + 1).Trim();
				if (kind == "input")
					inputs.Add(new InputTemplateProperty { Name = name, Value = string.Empty });
				else if (kind == "select")
					selects.Add(new ReportTemplateProperty { Name = name });
				else if (kind == "detail")
					details.Add(new ReportTemplateProperty { Name = name });
			}
			ReportTemplateProperties properties = new ReportTemplateProperties();
			properties.InputProperties = inputs.ToArray();
			properties.SelectProperties = selects.ToArray();
			properties.DetailProperties = details.ToArray();
			return properties;
		}

		private string[] ReadTemplate(long templateFileId)
		{
			Service<Purge.Restriction> documents = Documents;
			File file = documents.FileServices.GetFileByMasterId(templateFileId) ?? documents.FileServices.GetFileByVersionId(templateFileId);
			string dir = Path.Combine(Path.GetTempPath(), "ReportTemplates");
			Directory.CreateDirectory(dir);
			file.FileVersion.DownloadFileVersion(dir, null);
			return System.IO.File.ReadAllLines(Path.Combine(dir, file.Name));
		}

		public void GenerateReport(long templateFileId, long componentId, InputTemplateProperty[] inputs, string sortColumn, bool ascending,
			File.SearchCondition[] conditions, string downloadPath, string fileName)
		{
			ReportTemplateProperties template = GetReportTemplateProperties(templateFileId);
			StringBuilder text = new StringBuilder();
			text.AppendLine("Template\t" + templateFileId);
			text.AppendLine("Component\t" + componentId);
			foreach (InputTemplateProperty input in inputs ?? new InputTemplateProperty[0])
				text.AppendLine(input.Name + "\t" + input.Value);
			text.AppendLine("Sort\t" + sortColumn + "\t" + (ascending ? "ascending" : "descending"));
			foreach (File.SearchCondition condition in conditions ?? new File.SearchCondition[0])
				text.AppendLine("Filter\t" + condition.PropertyDefinitionID + "\t" + condition.SearchOperator + "\t" + condition.SearchText);
			List<string> columns = new List<string>();
			foreach (ReportTemplateProperty property in template.SelectProperties)
				columns.Add(property.Name);
			foreach (ReportTemplateProperty property in template.DetailProperties)
				columns.Add(property.Name);
			text.AppendLine(string.Join("\t", columns.ToArray()));
			Directory.CreateDirectory(downloadPath);
			System.IO.File.WriteAllText(Path.Combine(downloadPath, fileName), text.ToString());
		}
	}
}
