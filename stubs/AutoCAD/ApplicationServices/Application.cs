// Stands in for the CAD host's ApplicationServices namespace (the application, its documents, system variables, settings).
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.StandIn;

namespace Autodesk.AutoCAD.ApplicationServices
{
	public static partial class Application
	{
		static readonly DocumentCollection documentManager = new DocumentCollection();
		static readonly UserConfigurationManager userConfigurationManager = new UserConfigurationManager();
		// Variables kept by the application; CLAYER, DWGTITLED and TILEMODE come from the active drawing.
		static readonly Dictionary<string, object> variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
		{
			{ "CMDDIA", (short)1 },
			{ "FILEDIA", (short)1 },
			{ "LAYERFILTERALERT", (short)2 },
			{ "SHOWLAYERUSAGE", (short)0 },
		};

		public static DocumentCollection DocumentManager { get { return documentManager; } }
		public static UserConfigurationManager UserConfigurationManager { get { return userConfigurationManager; } }
		/// <summary>
		/// This stub gives null, so dialogs shown with it get no owner. In AutoCAD it is the host's
		/// main window.
		/// </summary>
		public static IWin32Window MainWindow { get { return null; } }

		public static object GetSystemVariable(string name)
		{
			Document doc = documentManager.MdiActiveDocument;
			switch (name.ToUpperInvariant())
			{
				case "CLAYER": return ((SymbolTableRecord)doc.Database.Clayer.Target).Name;
				case "DWGTITLED": return (short)(string.IsNullOrEmpty(doc.Database.Filename) ? 0 : 1);
				case "DWGNAME": return doc.Name;
				case "TILEMODE": return (short)(doc.Database.TileMode ? 1 : 0);
			}
			object value;
			if (!variables.TryGetValue(name, out value)) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			return value;
		}

		// A value keeps the type the variable has; CLAYER takes a layer name, TILEMODE 0 or 1.
		public static void SetSystemVariable(string name, object value)
		{
			Document doc = documentManager.MdiActiveDocument;
			if (string.Equals(name, "CLAYER", StringComparison.OrdinalIgnoreCase))
			{
				using (Transaction t = doc.Database.TransactionManager.StartTransaction())
				{
					LayerTable layers = (LayerTable)t.GetObject(doc.Database.LayerTableId, OpenMode.ForRead);
					doc.Database.Clayer = layers[value.ToString()];
					t.Commit();
				}
				return;
			}
			if (string.Equals(name, "TILEMODE", StringComparison.OrdinalIgnoreCase))
			{
				doc.Database.TileMode = Convert.ToInt16(value, System.Globalization.CultureInfo.InvariantCulture) != 0;
				return;
			}
			object old;
			if (!variables.TryGetValue(name, out old)) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			variables[name] = Convert.ChangeType(value, old.GetType(), System.Globalization.CultureInfo.InvariantCulture);
		}

		public static DialogResult ShowModalDialog(Form form) { return ShowModalDialog(null, form); }

		public static DialogResult ShowModalDialog(IWin32Window owner, Form form)
		{
			if (HostConsole.DialogsFromConsole)
				form.Shown += (s, e) => form.BeginInvoke((Action)(() => HostConsole.AnswerDialog(form)));
			return form.ShowDialog(owner);
		}
		/// <summary>
		/// The body is empty here, while AutoCAD redraws its screen.
		/// </summary>
		public static void UpdateScreen() { }
	}

	public partial class DocumentCollection
	{
		Document active;

		public Document MdiActiveDocument
		{
			get { return active ?? (active = new Document(new Database(true, false), "Drawing1.dwg")); }
		}

		// Commands run in the document's context here; nothing runs in the application's.
		public bool IsApplicationContext { get { return false; } }

		/// <summary>
		/// The count is fixed at one here, matching the single drawing MdiActiveDocument creates.
		/// AutoCAD counts every open document.
		/// </summary>
		public int Count { get { return 1; } }

		internal void Replace(Document document) { active = document; }
	}

	public partial class Document
	{
		readonly Editor editor;
		Control window;

		internal Document(Database database, string name)
		{
			Database = database;
			Name = name;
			editor = new Editor(this);
		}

		public Database Database { get; }
		public Editor Editor { get { return editor; } }
		public DatabaseServices.TransactionManager TransactionManager { get { return Database.TransactionManager; } }
		public string Name { get; internal set; }
		// The drawing's window, for its title text only.
		public Control Window { get { return window ?? (window = new Control { Text = Name }); } }
	}

	public partial class UserConfigurationManager
	{
		readonly ConfigurationSection root = new ConfigurationSection();

		// The section is named by the dialog's ConfigurationSectionName attribute, else by its type;
		// values live as long as the host runs.
		public IConfigurationSection OpenDialogSection(object dialog)
		{
			Type t = dialog.GetType();
			object[] names = t.GetCustomAttributes(typeof(ConfigurationSectionNameAttribute), true);
			string name = names.Length > 0 ? ((ConfigurationSectionNameAttribute)names[0]).Name : t.FullName;
			return root.CreateSubsection("Dialogs").CreateSubsection(name);
		}
	}

	public partial interface IConfigurationSection : IDisposable
	{
		object ReadProperty(string name, object defaultValue);
		void WriteProperty(string name, object value);
		IConfigurationSection CreateSubsection(string name);
	}

	sealed partial class ConfigurationSection : IConfigurationSection
	{
		readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		readonly Dictionary<string, ConfigurationSection> subsections = new Dictionary<string, ConfigurationSection>(StringComparer.OrdinalIgnoreCase);

		public object ReadProperty(string name, object defaultValue)
		{
			object value;
			return values.TryGetValue(name, out value) ? value : defaultValue;
		}

		public void WriteProperty(string name, object value) { values[name] = value; }

		public IConfigurationSection CreateSubsection(string name)
		{
			ConfigurationSection s;
			if (!subsections.TryGetValue(name, out s)) subsections.Add(name, s = new ConfigurationSection());
			return s;
		}

		public void Dispose() { }
	}

	[AttributeUsage(AttributeTargets.Class)]
	public partial class ConfigurationSectionNameAttribute : Attribute
	{
		public ConfigurationSectionNameAttribute(string name) { Name = name; }
		public string Name { get; }
	}

	public delegate bool InvokePublishBlockTemplateDialog(StringCollection srcDwgList, string blkfile, bool bEdit, out string savedBlkFile);

	public static partial class AcPublishServices
	{
		static InvokePublishBlockTemplateDialog invokeBlockTemplateDialog;

		public static void SetInvokePublishBlockTemplateDialogProc(InvokePublishBlockTemplateDialog proc) { invokeBlockTemplateDialog = proc; }

		// What the host's publishing calls when a block template is to be made or edited; false
		// when no plug-in registered a dialog.
		public static bool InvokeBlockTemplateDialog(StringCollection srcDwgList, string blkfile, bool bEdit, out string savedBlkFile)
		{
			savedBlkFile = "";
			return invokeBlockTemplateDialog != null && invokeBlockTemplateDialog(srcDwgList, blkfile, bEdit, out savedBlkFile);
		}
	}
}
