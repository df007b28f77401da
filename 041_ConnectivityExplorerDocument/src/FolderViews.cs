/*
 * The folder view of the document explorer: a grid lists a folder's files, one row per file, and a
 * tab strip beneath shows the single selected file. FolderViewControl fills its grid through a
 * GridDriver whose property provider, FileObjectTypePropertyProvider, is registered once with the
 * property manager and supplies both column definitions and per-file values. FolderViewGridState
 * gives the default column layout, keyed by the same strings the provider uses for its own
 * properties. Each selection change records the file in FolderViewData's static field, which the
 * tabs share, and activates or clears FileViewControl, which builds its tab pages once and reloads
 * only the visible one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;

namespace Connectivity.Explorer.Document
{
	/// <summary>A tab of a file's view.</summary>
	public interface IFileTabControl
	{
		string Label { get; }
		string HelpContext { get; }
	}

	/// <summary>Base of a tab page shown for a file.</summary>
	public class TabPageControl : UserControl, IFileTabControl
	{
		public virtual string Label
		{
			get { return Name; }
		}

		public virtual string HelpContext
		{
			get { return string.Empty; }
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
	}

	/// <summary>What the folder view shows: the file selected in it, and a file's versions by number.</summary>
	public class FolderViewData
	{
		/// <summary>
		/// Static, so every FolderViewData instance and the internal SelectedFile setter read and
		/// write one shared value; the folder view writes it on each selection change, null when no
		/// single file is selected.
		/// </summary>
		private static File m_selectedFile;

		public FolderViewData()
		{
		}

		/// <summary>The file selected in the folder view (shared by the file's tabs).</summary>
		public File CurrentSelectedFile
		{
			get { return m_selectedFile; }
			set { m_selectedFile = value; }
		}

		internal static File SelectedFile
		{
			set { m_selectedFile = value; }
		}

		/// <summary>
		/// Keys the file's versions by version number, so the list comes back in ascending version
		/// order; a number seen twice keeps the later version.
		/// </summary>
		public SortedList GetFileVersions(File file)
		{
			SortedList versions = new SortedList();
			foreach (FileVersion version in Files.GetFileVersions(file))
				versions[version.VersionNumber] = version;
			return versions;
		}
	}

	/// <summary>The layout of a folder's file list: status, type, name, version, comment, date, user.</summary>
	public class FolderViewGridState : GridState
	{
		/// <summary>
		/// Each key is an identifier, a set id and a data type joined by '!';
		/// FileObjectTypePropertyProvider.Add reads the type from the text after the last '!'.
		/// </summary>
		public const string StatusKey = "VaultStatus!569272ec-20e3-4fb1-8c29-a980eae7966a!string";
		public const string TypeKey = "FileType!e28f7c85-91c3-4646-8f3f-08872ac58004!string";
		public const string NameKey = "FileName!7BAF2BB8-20A6-477e-89FD-FAA29EA9E304!string";
		public const string VersionKey = "Version!7BAF2BB8-20A6-477e-89FD-FAA29EA9E304!int";
		public const string CheckedOutByKey = "CheckedOutBy!7BAF2BB8-20A6-477e-89FD-FAA29EA9E304!string";
		public const string CommentKey = "Comment!7EB3A061-3D76-419e-8F7E-F124D705A28B!string";

		public FolderViewGridState()
		{
		}

		/// <summary>
		/// Rebuilds the default layout after the base reset: columns in the order status, name,
		/// version, checked out by, comment, type, then the version column is right-aligned.
		/// </summary>
		public override void Reset()
		{
			base.Reset();
			Columns.Add(StatusKey);
			Columns.Add(NameKey);
			Columns.Add(VersionKey);
			Columns.Add(CheckedOutByKey);
			Columns.Add(CommentKey);
			Columns.Add(TypeKey);
			SetDefaultColumnProperties();
		}

		public override void ResetMetaData()
		{
		}

		protected override void SetDefaultColumnProperties()
		{
			// Find may come back null when the column is absent, so the alignment is only set on a
			// column that exists.
			GridColumnData version = Columns.Find(VersionKey);
			if (version != null)
				version.Alignment = GridColumnData.ColumnAlignment.Far;
		}
	}

	/// <summary>
	/// The properties of vault files: the explorer's own (status, name, version, checked out
	/// by, comment, type) and the vault's file property definitions (values read from the server).
	/// </summary>
	public class FileObjectTypePropertyProvider : PropertyProvider, PropertyProvider.IPropertyDefinitionProvider, PropertyProvider.IPropertyValueProvider
	{
		/// <summary>
		/// Filled by InitPropertyList and extended by LoadDefinitions; each load replaces it with a
		/// new collection.
		/// </summary>
		protected PropertyDefinitions m_propertyList;

		/// <summary>
		/// The provider answers for DocFile objects and serves as its own definition and value
		/// provider.
		/// </summary>
		public FileObjectTypePropertyProvider(string name) : base(typeof(DocFile))
		{
			Name = name;
			DefinitionProvider = this;
			ValueProvider = this;
		}

		/// <summary>The explorer's own file properties.</summary>
		public virtual PropertyDefinitions InitPropertyList()
		{
			m_propertyList = new PropertyDefinitions();
			Add(-1, FolderViewGridState.StatusKey, "Status");
			Add(-2, FolderViewGridState.NameKey, "Name");
			Add(-3, FolderViewGridState.VersionKey, "Version");
			Add(-4, FolderViewGridState.CheckedOutByKey, "Checked Out By");
			Add(-5, FolderViewGridState.CommentKey, "Comment");
			Add(-6, FolderViewGridState.TypeKey, "File Type");
			return m_propertyList;
		}

		private void Add(long id, string key, string displayName)
		{
			// The data type is the key's tail: for VersionKey the text after the last '!' is
			// "int", for the other system keys "string".
			PropertyDefinition def = new PropertyDefinition(id, key, displayName, key.Substring(key.LastIndexOf('!') + 1));
			def.Source = PropertyDefinition.PropertyDefinitionSource.System;
			m_propertyList.Add(def);
		}

		public virtual PropertyDefinitions LoadDefinitions()
		{
			// The system definitions go in first, so a server definition whose key matches one of
			// them is skipped rather than added twice.
			InitPropertyList();
			ArrayList serverDefs;
			try
			{
				serverDefs = Files.GetAllPropertyDefinitions();
			}
			catch (InvalidOperationException)
			{
				// When the server call throws InvalidOperationException the list holds the system
				// definitions alone.
				serverDefs = new ArrayList();
			}
			foreach (File.Property.Definition def in serverDefs)
			{
				// A server definition's key is built in the same identifier!set!type form as the
				// system keys, its type being the definition's DataType.
				PropertyDefinition propDef = new PropertyDefinition(def.Id, def.PropertyIdentifier + "!" + def.PropertySetId + "!" + def.DataType, def.DisplayName, def.DataType);
				propDef.Source = PropertyDefinition.PropertyDefinitionSource.Server;
				if (m_propertyList[propDef.Key] == null)
					m_propertyList.Add(propDef);
			}
			return m_propertyList;
		}

		public PropertyDefinitions LoadDefinitions(PropertyDefinition.PropertyDefinitionSource source)
		{
			return LoadDefinitions();
		}

		/// <summary>For each file, its values by key: the explorer's own from the file, the server's read in one call.</summary>
		public virtual void GetExplorerObjectProperties(IEnumerable explorerObjects, IEnumerable properties, Hashtable results)
		{
			List<long> versionIds = new List<long>();
			List<long> defIds = new List<long>();
			// byVersion maps a version id to the very table stored in results, so server values
			// written through it land in that file's results; two files with the same version id
			// leave only the later table reachable here.
			Hashtable byVersion = new Hashtable();
			foreach (object obj in explorerObjects)
			{
				File file = obj as File;
				// Objects that aren't File get no entry in results at all.
				if (file == null)
					continue;
				Hashtable values = new Hashtable();
				results[obj] = values;
				values[FolderViewGridState.StatusKey] = Status(file);
				values[FolderViewGridState.NameKey] = file.Name;
				values[FolderViewGridState.VersionKey] = file.MaxCheckedInVersionNumber;
				values[FolderViewGridState.CheckedOutByKey] = file.CheckedOut ? file.FileVersion.CreateUserName : string.Empty;
				values[FolderViewGridState.CommentKey] = file.FileVersion.Comment;
				values[FolderViewGridState.TypeKey] = System.IO.Path.GetExtension(file.Name).TrimStart('.').ToUpperInvariant();
				versionIds.Add(file.FileVersion.Id);
				byVersion[file.FileVersion.Id] = values;
			}
			Hashtable keysById = new Hashtable();
			foreach (PropertyDefinition def in properties)
			{
				// Only server definitions are queried; the system ones were already filled from
				// the File itself.
				if (def.Source == PropertyDefinition.PropertyDefinitionSource.Server)
				{
					defIds.Add(def.Id);
					keysById[def.Id] = def.Key;
				}
			}
			// With no files or no server definitions the server is not called and results keep the
			// system values only.
			if (versionIds.Count == 0 || defIds.Count == 0)
				return;
			foreach (File.Property.Item item in Files.GetProperties(versionIds.ToArray(), defIds.ToArray()))
			{
				Hashtable values = byVersion[item.FileVersionId] as Hashtable;
				string key = keysById[item.PropertyDefinitionId] as string;
				// An item whose version or definition wasn't asked for is dropped.
				if (values != null && key != null)
					values[key] = item.Value;
			}
		}

		private static string Status(File file)
		{
			// Locked is tested first, so a locked file shows "Locked" whether or not it is checked
			// out.
			if (file.Locked)
				return "Locked";
			if (!file.CheckedOut)
				return "Checked In";
			return "Checked Out";
		}

		public virtual Type GetPersistentGridStateType(string context)
		{
			return typeof(FolderViewGridState);
		}

		public IList<PropertyDefinition> AddUserDefinedDefinitions(IList<PropertyDefinition> defs) { return defs; }
		public void UpdateUserDefinedDefinition(PropertyDefinition def) { }
		public void DeleteUserDefinedDefinitions(IEnumerable<PropertyDefinition> defs) { }
		public IEnumerable<PropertyConstraint> LoadConstraints() { return new PropertyConstraint[0]; }
		public PropertyConstraint AddConstraint(PropertyDefinition def, PropertyConstraint constraint) { return constraint; }
		public void UpdateConstraint(PropertyDefinition def, PropertyConstraint constraint) { }
		public void DeleteConstraint(PropertyDefinition def, PropertyConstraint constraint) { }
		public string GetCellTextOverride(IExplorerObject explorerObject, PropertyDefinition propDef, string currentText, object currentValue) { return null; }
		public string GetDataTip(IExplorerObject explorerObject, PropertyDefinition propDef, object currentCellValue, string strCurrentValue) { return strCurrentValue; }

		public void GetPropertyValues(BackgroundWorker worker, PropertyRetrievalArguments args)
		{
			// All values are computed at once and handed over in a single progress report at 100.
			PropertyRetrievalIncrementalResults results = new PropertyRetrievalIncrementalResults();
			results.Values = GetPropertyValues(args);
			results.Definitions = args.Definitions;
			worker.ReportProgress(100, results);
		}

		public PropertyRetrievalValues GetPropertyValues(PropertyRetrievalArguments args)
		{
			Hashtable results = new Hashtable();
			GetExplorerObjectProperties(args.RetrievalObjects, args.Definitions, results);
			return PropertyRetrievalValues.FromHashtable(results);
		}

		public Image GetPropertyHeaderImage(PropertyDefinition propDef) { return null; }
		public IPropertyEditor PropertyEditor { get { return null; } set { } }
	}

	/// <summary>
	/// The files of a folder (latest versions) in a grid; below it the tabs of the selected file
	/// (TabManager's pages for File).
	/// </summary>
	public class FolderViewControl : UserControl, IExplorerControl, IMultiViewCompatibleControl
	{
		private readonly GridControl m_grid = new GridControl();
		private readonly GridView m_view = new GridView();
		private readonly GridDriver m_driver;
		private readonly FileViewControl m_fileView = new FileViewControl();
		private readonly ExplorerSelectionContainer m_selection = new ExplorerSelectionContainer();
		private readonly SelectedItemBar m_captionBar;
		private DocFolder m_folder;

		public FolderViewControl(SelectedItemBar captionBar)
		{
			// The grid takes the upper pane of a horizontal split and the file's tabs the lower;
			// the selection container is both the driver's selection set and the source of
			// OnSelectionChanged.
			m_captionBar = captionBar;
			m_grid.MainView = m_view;
			m_view.OptionsSelection.MultiSelect = true;
			SplitContainer split = new SplitContainer();
			split.Dock = DockStyle.Fill;
			split.Orientation = Orientation.Horizontal;
			split.SplitterDistance = 200;
			m_grid.Dock = DockStyle.Fill;
			m_fileView.Dock = DockStyle.Fill;
			split.Panel1.Controls.Add(m_grid);
			split.Panel2.Controls.Add(m_fileView);
			Controls.Add(split);
			m_driver = new GridDriver(m_grid, "Folder View Grid");
			m_driver.SelectionSet = m_selection;
			m_driver.EmptyGridMessage = "There are no files in this folder.";
			m_selection.DefaultType = typeof(DocFile);
			m_selection.Changed += OnSelectionChanged;
		}

		public GridControl Grid
		{
			get { return m_grid; }
		}

		public FileViewControl FileView
		{
			get { return m_fileView; }
		}

		public Control Control { get { return this; } }
		public ExplorerSelectionSet SelectionSet { get { return m_selection; } }
		public ISelectionProvider SelectionProvider { get { return m_selection; } }
		public ICustomizer Customizer { get { return m_driver.Customizer; } }
		public CommandProviderSet CommandProviders { get { return m_driver.DefaultProviderSet; } }
		public bool NeedsRefresh { get; set; }

		public void Activate(IExplorerObject activatedObject)
		{
			// Anything other than a DocFolder leaves m_folder null, so Populate then shows an
			// empty grid.
			m_folder = activatedObject as DocFolder;
			if (m_captionBar != null && m_folder != null)
			{
				m_captionBar.Label = m_folder.DisplayName;
				// The second caption shows the working folder the vault folder maps to, in
				// parentheses.
				m_captionBar.Label2 = "(" + CurrentWorkingFolder.Instance.Retrieve(m_folder.FullName) + ")";
			}
			Populate();
		}

		public void Deactivate()
		{
			m_folder = null;
			m_selection.Clear();
			m_driver.ClearObjects();
			m_fileView.Deactivate();
		}

		void IExplorerControl.Refresh()
		{
			Populate();
		}

		private void Populate()
		{
			// Rows and selection are cleared first, so a refresh never keeps rows or a selection
			// of files the folder no longer lists.
			m_driver.ClearObjects();
			m_selection.Clear();
			if (m_folder == null)
				return;
			// The provider is created and registered on the first populate only; later calls reuse
			// the cached one.
			PropertyProvider provider = ExplorerApp.PropertyManager.GetProviderCache(typeof(DocFile));
			if (provider == null)
			{
				provider = new FileObjectTypePropertyProvider("Files");
				ExplorerApp.PropertyManager.AddProvider(provider);
			}
			m_driver.SetContext(provider, null, true);
			// HiddenFilesVisibility.Setting decides whether hidden files are listed.
			foreach (File file in m_folder.GetFiles(HiddenFilesVisibility.Setting))
				m_driver.AddObject(file);
			m_driver.Apply();
		}

		public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
		{
			// Selects only the first row holding that exact object, after clearing the rest; the
			// callback runs only when a row matched.
			for (int row = 0; row < m_grid.Rows.Count; row++)
			{
				if (m_driver.GetRowExplorerObject(row) == selection)
				{
					m_grid.ClearSelection();
					m_grid.Rows[row].Selected = true;
					if (callback != null)
						callback(selection);
					return;
				}
			}
		}

		/// <summary>Selects the file of the given name; false when the folder has none.</summary>
		public bool SelectFile(string name)
		{
			foreach (object obj in m_driver.GetObjects())
			{
				File file = obj as File;
				// The name comparison is exact and case-sensitive, so "A.dwg" does not match
				// "a.dwg".
				if (file != null && file.Name == name)
				{
					SetSelection((IExplorerObject)file, null);
					return true;
				}
			}
			return false;
		}

		private void OnSelectionChanged(object sender, EventArgs e)
		{
			// When GetSingleSelection gives no File, the shared selected file becomes null and the
			// tabs are deactivated.
			File file = m_selection.GetSingleSelection() as File;
			FolderViewData.SelectedFile = file;
			if (file == null)
				m_fileView.Deactivate();
			else
				m_fileView.Activate((IExplorerObject)file);
			ExplorerForm form = ExplorerApp.Application.ExplorerForm;
			if (form != null)
				form.ExplorerStatusBar.Panels.View.Text = m_grid.Rows.Count + " file(s), " + m_selection.Objects.Count + " selected";
		}

		public void PreShow() { }
		public void PostShow() { }
		public void PreHide() { }
		public void PostHide() { }
	}

	/// <summary>The tabs of a file: one page per control type TabManager lists for files.</summary>
	public class FileViewControl : UserControl, IExplorerControl
	{
		private readonly TabControl m_tabs = new TabControl();
		/// <summary>
		/// Holds one entry per tab page in the same order, null for a page control that isn't an
		/// IExplorerControl, so a tab index also indexes this list.
		/// </summary>
		private readonly List<IExplorerControl> m_pages = new List<IExplorerControl>();
		private IExplorerObject m_file;

		public FileViewControl()
		{
			m_tabs.Dock = DockStyle.Fill;
			// Switching tabs reloads the newly shown page for the current file.
			m_tabs.SelectedIndexChanged += delegate { ActivateSelected(); };
			Controls.Add(m_tabs);
		}

		public TabControl Tabs
		{
			get { return m_tabs; }
		}

		public Control Control { get { return this; } }
		public ExplorerSelectionSet SelectionSet { get { return null; } }
		public ISelectionProvider SelectionProvider { get { return null; } }
		public ICustomizer Customizer { get { return null; } }
		public CommandProviderSet CommandProviders { get { return null; } }

		public void Activate(IExplorerObject activatedObject)
		{
			// Pages are built on the first activation; the file must be set before
			// ActivateSelected, which does nothing without one.
			EnsurePages();
			m_file = activatedObject;
			ActivateSelected();
		}

		public void Deactivate()
		{
			m_file = null;
			foreach (IExplorerControl page in m_pages)
				page.Deactivate();
		}

		void IExplorerControl.Refresh()
		{
			ActivateSelected();
		}

		public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
		{
		}

		private void EnsurePages()
		{
			// Pages are built once; any existing tab means the list is already filled.
			if (m_tabs.TabPages.Count > 0)
				return;
			foreach (Type pageType in TabManager.GetPages(typeof(File)))
			{
				// Each listed type is created with its parameterless constructor and must be a
				// Control.
				Control control = (Control)Activator.CreateInstance(pageType);
				IFileTabControl tab = control as IFileTabControl;
				// The tab's caption is the control's Label when it implements IFileTabControl,
				// else its type name.
				TabPage page = new TabPage(tab == null ? pageType.Name : tab.Label);
				control.Dock = DockStyle.Fill;
				page.Controls.Add(control);
				m_tabs.TabPages.Add(page);
				IExplorerControl explorerControl = control as IExplorerControl;
				m_pages.Add(explorerControl);
			}
		}

		private void ActivateSelected()
		{
			int index = m_tabs.SelectedIndex;
			// Nothing happens with no file, no selected tab or a page that isn't an
			// IExplorerControl.
			if (m_file == null || index < 0 || index >= m_pages.Count || m_pages[index] == null)
				return;
			try
			{
				// Deactivating before activating makes the page reload even when it already shows
				// the same file; a failure is shown in a message box instead of escaping the tab
				// change event.
				m_pages[index].Deactivate();
				m_pages[index].Activate(m_file);
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show(ex);
			}
		}
	}
}
