// Stand-in for the reporting service (Connectivity.Services.Reporting, a server not in the repo): templates are text files in a vault folder, reports are tab-separated files written locally.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using Connectivity.Services.Component;
using CompBOMViewOptions = Connectivity.Proxies.Component.ComponentServiceProxy.CompBOMViewOptions;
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

		/// <summary>The template folder; fault 1000 while none is set (as the client checks for).</summary>
		public Folder GetReportTemplateFolder()
		{
			if (!System.IO.File.Exists(SettingsFile))
				throw new System.Web.Services.Protocols.SoapException("1000", System.Web.Services.Protocols.SoapException.ServerFaultCode);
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
			File file = documents.FileServices.GetFileByVersionId(templateFileId);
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
			foreach (string[] row in Rows(componentId, columns, sortColumn, ascending, conditions))
				text.AppendLine(string.Join("\t", row));
			Directory.CreateDirectory(downloadPath);
			System.IO.File.WriteAllText(Path.Combine(downloadPath, fileName), text.ToString());
		}

		/// <summary>
		/// One row per component of the component's structure (itself first, then its children on
		/// all levels): a column named Name or Quantity takes the component's name or usage, another
		/// the value of the component property of that display name. A filter keeps the rows whose
		/// value of its property (any column when none) holds its text.
		/// </summary>
		private List<string[]> Rows(long componentId, List<string> columns, string sortColumn, bool ascending, File.SearchCondition[] conditions)
		{
			Components components = new Connectivity.Services.Component.Service(m_securityContext).ComponentServices;
			List<Component.Component> all = new List<Component.Component>();
			foreach (Component.Component root in components.GetComponentBOMByComponentIds(new long[] { componentId }, CompBOMViewOptions.kInclAllChildren))
				Walk(root, all);
			Dictionary<string, long> defIds = new Dictionary<string, long>();
			Dictionary<long, string> defNames = new Dictionary<long, string>();
			// One definition per display name: the first (the component's own come first).
			foreach (Component.Component.Property.Definition def in components.GetAllComponentPropertyDefinitions())
			{
				if (defIds.ContainsKey(def.DisplayName))
					continue;
				defIds[def.DisplayName] = def.Id;
				defNames[def.Id] = def.DisplayName;
			}
			long[] ids = all.ConvertAll(c => c.Id).ToArray();
			Dictionary<long, Dictionary<string, string>> values = new Dictionary<long, Dictionary<string, string>>();
			foreach (Component.Component c in all)
			{
				values[c.Id] = new Dictionary<string, string>();
				values[c.Id]["Name"] = c.Name;
				values[c.Id]["Quantity"] = c.UsageCount.ToString();
			}
			if (ids.Length > 0)
				foreach (Component.Component.Property.Item item in components.GetComponentProperties(ids, new List<long>(defIds.Values).ToArray()))
					if (values.ContainsKey(item.ComponentId) && defNames.ContainsKey(item.PropertyDefinitionId) && !values[item.ComponentId].ContainsKey(defNames[item.PropertyDefinitionId]))
						values[item.ComponentId][defNames[item.PropertyDefinitionId]] = Convert.ToString(item.Value);
			List<string[]> rows = new List<string[]>();
			foreach (Component.Component c in all)
			{
				bool keep = true;
				foreach (File.SearchCondition condition in conditions ?? new File.SearchCondition[0])
				{
					string text = condition.SearchText ?? string.Empty;
					string name;
					IEnumerable<string> held = defNames.TryGetValue(condition.PropertyDefinitionID, out name) ? new[] { values[c.Id].ContainsKey(name) ? values[c.Id][name] : null } : (IEnumerable<string>)values[c.Id].Values;
					bool found = false;
					foreach (string value in held)
						found |= value != null && value.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0;
					keep &= found;
				}
				if (keep)
					rows.Add(columns.ConvertAll(column => values[c.Id].ContainsKey(column) ? values[c.Id][column] : string.Empty).ToArray());
			}
			int sort = columns.IndexOf(sortColumn ?? string.Empty);
			if (sort >= 0)
			{
				rows.Sort((a, b) => string.Compare(a[sort], b[sort], StringComparison.OrdinalIgnoreCase) * (ascending ? 1 : -1));
			}
			return rows;
		}

		private static void Walk(Component.Component component, List<Component.Component> all)
		{
			all.Add(component);
			foreach (Component.Component child in component.Children)
				Walk(child, all);
		}
	}
}
