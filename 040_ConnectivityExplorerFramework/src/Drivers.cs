/*
 * Connects explorer objects to tree lists and grids. Each driver owns a customizer that holds a
 * GridState and capability flags, and SetContext sets the property provider and a fresh state for
 * the driver's context. Objects are added, then Apply builds the columns the provider knows from
 * the state, fetches all values in one batch through DriverSupport, formats each cell and rebuilds
 * the control. Selection changes go into an ExplorerSelectionContainer when one is set, and a
 * right click opens the explorer form's menu for that selection. Objects added after Apply stay
 * hidden until the next Apply.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// These are flags; All combines the four actions.
	/// </summary>
	[Flags]
	public enum Capability
	{
		None = 0,
		Delete = 1,
		ContextMenu = 2,
		Sort = 4,
		ColumnChooser = 8,
		All = Delete | ContextMenu | Sort | ColumnChooser
	}

	/// <summary>Something that lays out a control (a grid's columns).</summary>
	public interface ICustomizer
	{
	}

	/// <summary>
	/// Keeps a grid's layout (its GridState) and what the user may do in it (its capabilities).
	/// </summary>
	public class BaseDevExpressCustomizer : ICustomizer
	{
		public delegate void VisibleColumnsChangedEventHandler(object sender, EventArgs e);

		/// <summary>
		/// Never null, because the setter replaces null with a new state.
		/// </summary>
		private GridState m_state = new GridState();

		public event VisibleColumnsChangedEventHandler VisibleColumnsChanged;

		public BaseDevExpressCustomizer(string contextName)
		{
			ContextName = contextName;
			DefaultCapabilities = Capability.All;
		}

		public string ContextName { get; private set; }
		public Capability DefaultCapabilities { get; set; }

		public GridState State
		{
			get { return m_state; }
			set { m_state = value ?? new GridState(); }
		}

		public virtual bool HasCapability(Capability test)
		{
			// Every bit of test must be set. With Delete|Sort allowed, a test for Delete|Sort is
			// true and a test for Delete|ContextMenu is false; None is always true.
			return (DefaultCapabilities & test) == test;
		}

		/// <summary>Lays the control out by State (a state without columns is reset first).</summary>
		public virtual void Apply()
		{
			// A state with no columns is reset so its defaults apply. Listeners are then notified
			// even when nothing changed.
			if (m_state.Columns.Count == 0)
				m_state.Reset();
			OnVisibleColumnsChanged();
		}

		protected void OnVisibleColumnsChanged()
		{
			// Copying the delegate first means a handler removed between the null check and the
			// call cannot make the call fail.
			VisibleColumnsChangedEventHandler handler = VisibleColumnsChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}

	public class TreeDevExpressCustomizer : BaseDevExpressCustomizer
	{
		public TreeDevExpressCustomizer(TreeList treeList, string contextName) : base(contextName)
		{
			TreeList = treeList;
		}

		public TreeList TreeList { get; private set; }
	}

	public class GridDevExpressCustomizer : BaseDevExpressCustomizer
	{
		public GridDevExpressCustomizer(GridControl grid, string contextName) : base(contextName)
		{
			Grid = grid;
		}

		public GridControl Grid { get; private set; }
	}

	/// <summary>What the drivers share: objects, their property provider, grid state and messages.</summary>
	internal static class DriverSupport
	{
		/// <summary>The grid state for a provider's context: the provider's own type, or a plain one.</summary>
		public static GridState CreateState(PropertyProvider provider, string contextName)
		{
			// The provider may name a GridState subtype for the context, created through its
			// parameterless constructor. Reset runs on either kind of state.
			Type type = provider == null || provider.ValueProvider == null ? null : provider.ValueProvider.GetPersistentGridStateType(contextName);
			GridState state = type == null ? new GridState() : (GridState)Activator.CreateInstance(type);
			state.Reset();
			return state;
		}

		/// <summary>The definitions of the state's columns that the provider knows.</summary>
		public static List<PropertyDefinition> Columns(GridState state, PropertyProvider provider)
		{
			List<PropertyDefinition> defs = new List<PropertyDefinition>();
			if (provider == null)
				return defs;
			foreach (GridState.GridColumnData column in state.Columns)
			{
				// Keys the provider does not define are dropped, and the order follows the state's
				// columns.
				PropertyDefinition def = provider.Definitions[column.Key];
				if (def != null)
					defs.Add(def);
			}
			return defs;
		}

		/// <summary>Each object's values by key, from the provider.</summary>
		public static Hashtable Values(PropertyProvider provider, IEnumerable objects, List<PropertyDefinition> defs)
		{
			Hashtable results = new Hashtable();
			// With no columns the provider is not asked and the table stays empty. The drivers
			// read each entry as object to a Hashtable of definition key to value.
			if (provider != null && provider.ValueProvider != null && defs.Count > 0)
				provider.ValueProvider.GetExplorerObjectProperties(objects, defs, results);
			return results;
		}

		/// <summary>The text a cell shows (the provider may override it).</summary>
		public static string CellText(PropertyProvider provider, object obj, PropertyDefinition def, object value)
		{
			// The definition formats the value first. Only an IExplorerObject can get a
			// replacement, and only when the provider returns a non-null override.
			string text = def.Format(value);
			IExplorerObject explorerObject = obj as IExplorerObject;
			if (provider != null && provider.ValueProvider != null && explorerObject != null)
			{
				string over = provider.ValueProvider.GetCellTextOverride(explorerObject, def, text, value);
				if (over != null)
					text = over;
			}
			return text;
		}

		public static System.Windows.Forms.Label MessageLabel(Control owner)
		{
			// The label fills its owner and stays hidden until UpdateMessage shows it.
			System.Windows.Forms.Label label = new System.Windows.Forms.Label();
			label.AutoSize = false;
			label.TextAlign = ContentAlignment.TopCenter;
			label.BackColor = SystemColors.Window;
			label.ForeColor = SystemColors.GrayText;
			label.Dock = DockStyle.Fill;
			label.Visible = false;
			owner.Controls.Add(label);
			return label;
		}

		public static void ShowCommandMenu(Control control, Point location, ExplorerSelectionSet selection)
		{
			ExplorerForm form = ExplorerApp.Application.ExplorerForm;
			// No menu appears without an explorer form or with an empty selection.
			if (form == null || selection == null || selection.Objects.Count == 0)
				return;
			ContextMenuStrip menu = form.BuildContextMenu(selection);
			if (menu != null)
				menu.Show(control, location);
		}
	}

	/// <summary>
	/// Shows explorer objects in a tree list: each object a node under its parent's node, one
	/// column per column of the grid state, values from the property provider.
	/// </summary>
	public class TreeListDriver : ISelectionProvider
	{
		public delegate void SelectionChangedHandler(TreeListDriver sender, IList<IExplorerObject> selectedObjects);

		/// <summary>
		/// One entry exists per AddObject call, so the same object can appear in several entries
		/// and as several nodes.
		/// </summary>
		private class Entry
		{
			public object Object;
			public string Key;
			public string ParentKey;
			public int ImageIndex;
		}

		protected TreeList m_treeList;
		protected BaseDevExpressCustomizer m_customizer;
		private PropertyProvider m_provider;
		private readonly List<Entry> m_entries = new List<Entry>();
		private readonly Hashtable m_entriesByKey = new Hashtable();
		/// <summary>
		/// Rebuilt by each Populate and filled in list order; parents are looked up here.
		/// </summary>
		private readonly Hashtable m_nodesByKey = new Hashtable();
		private ExplorerSelectionContainer m_selectionSet;
		private readonly CommandProviderSet m_defaultProviderSet = new CommandProviderSet();
		private readonly System.Windows.Forms.Label m_message;
		/// <summary>
		/// Keys run "1", "2", and so on. The counter is not reset by ClearObjects, so keys from a
		/// cleared list never match new entries.
		/// </summary>
		private int m_nextKey;
		/// <summary>
		/// Set while Populate or the customizer's Apply runs. It suppresses re-entry from
		/// VisibleColumnsChanged and selects the loading message.
		/// </summary>
		private bool m_populating;
		private string m_emptyGridMessage = string.Empty;

		public event SelectionChangedHandler SelectionChanged;

		public TreeListDriver(TreeList treeList, string contextName)
		{
			m_treeList = treeList;
			m_customizer = CreateCustomizer(contextName);
			ContextName = contextName;
			PopulatingGridMessage = "Loading...";
			EnableExplorerObjectMenus = true;
			// The image index given to AddObject refers to this list.
			m_treeList.ImageList = ExplorerApp.ImageManager.GetImageList("stock16x16");
			m_treeList.SelectionChanged += OnTreeSelectionChanged;
			m_treeList.NodeMouseDoubleClick += OnNodeDoubleClick;
			m_treeList.MouseUp += OnMouseUp;
			m_treeList.ShowNodeToolTips = true;
			m_message = DriverSupport.MessageLabel(m_treeList);
		}

		public string ContextName { get; private set; }

		public virtual BaseDevExpressCustomizer CreateCustomizer(string contextName)
		{
			TreeDevExpressCustomizer customizer = new TreeDevExpressCustomizer(m_treeList, contextName);
			customizer.VisibleColumnsChanged += new BaseDevExpressCustomizer.VisibleColumnsChangedEventHandler(customizer_VisibleColumnsChanged);
			return customizer;
		}

		/// <summary>Re-lays the tree when the customizer's columns change.</summary>
		protected void customizer_VisibleColumnsChanged(object sender, EventArgs e)
		{
			// Apply sets m_populating around the customizer's Apply, so this handler does not also
			// populate and the tree is built only once.
			if (!m_populating)
				Populate();
		}

		public BaseDevExpressCustomizer Customizer
		{
			get { return m_customizer; }
		}

		public CommandProviderSet DefaultProviderSet
		{
			get { return m_defaultProviderSet; }
		}

		public ExplorerSelectionContainer SelectionSet
		{
			get { return m_selectionSet; }
			set { m_selectionSet = value; }
		}

		public IHotCellHandler HotCellHandler { get; set; }
		public bool EnableExplorerObjectMenus { get; set; }
		public string PopulatingGridMessage { get; set; }

		public string EmptyGridMessage
		{
			get { return m_emptyGridMessage; }
			set { m_emptyGridMessage = value ?? string.Empty; UpdateMessage(); }
		}

		public bool IsPopulating
		{
			get { return m_populating; }
		}

		/// <summary>Sets the provider of the columns and values, and the grid state for it.</summary>
		public void SetContext(PropertyProvider provider, object context, bool reset)
		{
			m_provider = provider;
			// The state is replaced, so the previous layout is dropped; the new state's columns
			// take effect at the next Apply.
			if (m_customizer != null)
				m_customizer.State = DriverSupport.CreateState(provider, ContextName);
		}

		/// <summary>Adds an object under the object of parentKey ("" or null: a root); returns its key.</summary>
		public string AddObject(object obj, string parentKey, int imageIndex)
		{
			Entry entry = new Entry();
			entry.Object = obj;
			entry.ParentKey = string.IsNullOrEmpty(parentKey) ? null : parentKey;
			entry.ImageIndex = imageIndex;
			// A parent must be added before its children. Populate builds nodes in list order, so
			// a parent not yet built leaves the child as a root.
			entry.Key = (++m_nextKey).ToString();
			m_entries.Add(entry);
			m_entriesByKey[entry.Key] = entry;
			return entry.Key;
		}

		public void ClearObjects()
		{
			m_entries.Clear();
			m_entriesByKey.Clear();
			m_nodesByKey.Clear();
			// UpdateMessage runs after clearing, so the empty message shows when one is set.
			m_treeList.ClearNodes();
			UpdateMessage();
		}

		/// <summary>Builds the tree from the objects added.</summary>
		public void Apply()
		{
			if (m_customizer != null)
			{
				m_populating = true;
				try
				{
					m_customizer.Apply();
				}
				finally
				{
					m_populating = false;
				}
			}
			// This runs after the flag has been cleared, so the customizer's own event cannot have
			// populated the tree already.
			Populate();
		}

		private void Populate()
		{
			m_populating = true;
			// The focused object is remembered so it can be focused again once the tree is
			// rebuilt.
			object focused = GetFocusedObject();
			m_treeList.BeginUpdate();
			try
			{
				m_treeList.ClearNodes();
				m_nodesByKey.Clear();
				m_treeList.Columns.Clear();
				GridState state = m_customizer == null ? new GridState() : m_customizer.State;
				List<PropertyDefinition> defs = DriverSupport.Columns(state, m_provider);
				foreach (PropertyDefinition def in defs)
					m_treeList.Columns.AddField(def.Key).Caption = def.DisplayName;
				// Duplicates are removed so the provider is asked once per object.
				ArrayList objects = new ArrayList();
				foreach (Entry entry in m_entries)
				{
					if (!objects.Contains(entry.Object))
						objects.Add(entry.Object);
				}
				Hashtable values = DriverSupport.Values(m_provider, objects, defs);
				foreach (Entry entry in m_entries)
				{
					// A missing parent node makes this node a root.
					TreeListNode parent = entry.ParentKey == null ? null : m_nodesByKey[entry.ParentKey] as TreeListNode;
					Hashtable objectValues = values[entry.Object] as Hashtable;
					object[] cells = new object[defs.Count];
					for (int i = 0; i < defs.Count; i++)
						cells[i] = DriverSupport.CellText(m_provider, entry.Object, defs[i], objectValues == null ? null : objectValues[defs[i].Key]);
					// When no column is defined, the node shows the object's Name, or its string
					// form, instead.
					if (defs.Count == 0)
					{
						m_treeList.Columns.AddField("Name");
						cells = new object[] { entry.Object is IExplorerObject ? ((IExplorerObject)entry.Object).Name : Convert.ToString(entry.Object) };
					}
					TreeListNode node = m_treeList.AppendNode(cells, parent);
					node.Tag = entry.Object;
					node.ImageIndex = node.SelectedImageIndex = entry.ImageIndex;
					// The tooltip comes from the first hot cell in definition order, or is empty.
					node.ToolTipText = ToolTip(entry.Object, defs, objectValues);
					m_nodesByKey[entry.Key] = node;
				}
			}
			finally
			{
				m_treeList.EndUpdate();
				m_populating = false;
			}
			// The flag is already cleared, so an empty tree shows the empty message, not the
			// loading one.
			UpdateMessage();
			if (focused != null)
			{
				// Focus returns to the first node that shows the same object.
				string key = GetTreeKeyFromExplorerObject(focused);
				if (key != null)
					SetFocus(GetTreeNodeFromKey(key));
			}
		}

		private string ToolTip(object obj, List<PropertyDefinition> defs, Hashtable values)
		{
			IExplorerObject row = obj as IExplorerObject;
			if (HotCellHandler == null || row == null || values == null)
				return string.Empty;
			foreach (PropertyDefinition def in defs)
			{
				object value = values[def.Key];
				if (HotCellHandler.IsHotCell(row, def, value))
					return HotCellHandler.GetHotCellToolTip(row, def, value, string.Empty);
			}
			return string.Empty;
		}

		private void UpdateMessage()
		{
			m_message.Text = m_populating ? PopulatingGridMessage : m_emptyGridMessage;
			// The message is visible only when the tree has no root nodes and the text is
			// non-empty.
			m_message.Visible = m_treeList.Nodes.Count == 0 && m_message.Text.Length > 0;
		}

		public object GetFocusedObject()
		{
			TreeListNode node = m_treeList.FocusedNode;
			return node == null ? null : node.Tag;
		}

		public ICollection GetObjects()
		{
			ArrayList objects = new ArrayList();
			foreach (Entry entry in m_entries)
			{
				if (!objects.Contains(entry.Object))
					objects.Add(entry.Object);
			}
			return objects;
		}

		public ICollection GetSelectedObjects()
		{
			ArrayList objects = new ArrayList();
			foreach (TreeListNode node in m_treeList.Selection)
			{
				if (node.Tag != null && !objects.Contains(node.Tag))
					objects.Add(node.Tag);
			}
			return objects;
		}

		public bool ContainsObject(object obj)
		{
			// Objects are compared by reference.
			return m_entries.Exists(e => e.Object == obj);
		}

		/// <summary>The key of the first node showing obj, or null.</summary>
		public string GetTreeKeyFromExplorerObject(object obj)
		{
			Entry entry = m_entries.Find(e => e.Object == obj);
			return entry == null ? null : entry.Key;
		}

		public TreeListNode GetTreeNodeFromKey(string key)
		{
			return key == null ? null : m_nodesByKey[key] as TreeListNode;
		}

		public void SetFocus(TreeListNode node)
		{
			if (node != null)
				m_treeList.FocusedNode = node;
		}

		public void SetSelection(TreeListNode node)
		{
			SetSelection(node, null);
		}

		public void SetSelection(TreeListNode node, SetSelectionCallback callback)
		{
			if (node == null)
				return;
			SetSelection(new List<TreeListNode>(new TreeListNode[] { node }), callback);
		}

		public void SetSelection(List<TreeListNode> nodes)
		{
			SetSelection(nodes, null);
		}

		public void SetSelection(List<TreeListNode> nodes, SetSelectionCallback callback)
		{
			// Null nodes are dropped. The first remaining node is focused and scrolled into view,
			// and the callback receives its object, or null when that is not an IExplorerObject.
			List<TreeListNode> shown = nodes.FindAll(n => n != null);
			if (shown.Count == 0)
				return;
			m_treeList.FocusedNode = shown[0];
			m_treeList.SelectNodes(shown);
			m_treeList.MakeNodeVisible(shown[0]);
			if (callback != null)
				callback(shown[0].Tag as IExplorerObject);
		}

		private void OnTreeSelectionChanged(object sender, EventArgs e)
		{
			List<IExplorerObject> selected = new List<IExplorerObject>();
			foreach (object obj in GetSelectedObjects())
			{
				IExplorerObject explorerObject = obj as IExplorerObject;
				if (explorerObject != null)
					selected.Add(explorerObject);
			}
			// Only IExplorerObject items are passed to the container and the event.
			if (m_selectionSet != null)
				m_selectionSet.Set(selected);
			SelectionChangedHandler handler = SelectionChanged;
			if (handler != null)
				handler(this, selected);
		}

		private void OnNodeDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
		{
			IExplorerObject row = e.Node.Tag as IExplorerObject;
			if (row == null)
				return;
			if (HotCellHandler != null)
			{
				TreeListNode node = (TreeListNode)e.Node;
				foreach (TreeListColumn column in m_treeList.Columns)
				{
					// A column's FieldName is the definition key given to it in Populate.
					PropertyDefinition def = m_provider == null ? null : m_provider.Definitions[column.FieldName];
					object value = node.GetValue(column);
					if (def != null && HotCellHandler.IsHotCell(row, def, value))
					{
						// The first hot cell handles the double click, and the object view is not
						// opened.
						HotCellHandler.OnHotCellClicked(row, def, value);
						return;
					}
				}
			}
			// No hot cell: the object's own view.
			if (ExplorerApp.Application != null && ExplorerApp.Application.ExplorerForm != null)
				ExplorerApp.Application.ExplorerForm.ShowObjectView(row);
		}

		private void OnMouseUp(object sender, MouseEventArgs e)
		{
			// Only the right button opens a menu, and only when menus are enabled and the
			// customizer allows ContextMenu.
			if (e.Button != MouseButtons.Right || !EnableExplorerObjectMenus)
				return;
			if (m_customizer != null && !m_customizer.HasCapability(Capability.ContextMenu))
				return;
			DriverSupport.ShowCommandMenu(m_treeList, e.Location, m_selectionSet);
		}
	}

	/// <summary>
	/// Shows explorer objects in a grid: one row per object, one column per column of the grid
	/// state, values from the property provider.
	/// </summary>
	public class GridDriver : ISelectionProvider
	{
		/// <summary>
		/// This hidden int column maps each table row back to its index in m_objects, so the object
		/// can still be found when the view's row order differs from the table's.
		/// </summary>
		private const string IndexColumn = "__index";
		private readonly GridControl m_grid;
		private readonly GridDevExpressCustomizer m_customizer;
		private readonly ArrayList m_objects = new ArrayList();
		private readonly CommandProviderSet m_defaultProviderSet = new CommandProviderSet();
		private PropertyProvider m_provider;
		private ExplorerSelectionContainer m_selectionSet;

		public GridDriver(GridControl grid, string contextName)
		{
			m_grid = grid;
			ContextName = contextName;
			m_customizer = new GridDevExpressCustomizer(grid, contextName);
			EnableExplorerObjectMenus = true;
			EmptyGridMessage = string.Empty;
			m_grid.SelectionChanged += OnGridSelectionChanged;
			m_grid.MouseUp += OnMouseUp;
			GridView view = m_grid.MainView as GridView;
			if (view != null)
				view.CustomDrawEmptyForeground += OnDrawEmpty;
			// The grid printer is registered as this driver's default print provider.
			m_defaultProviderSet.SetCommandPlugin(CommandProviderSet.ProviderType.PrintProvider, new GridPrintProvider(grid));
		}

		/// <summary>Prints the grid as it shows it (the column captions, then a line a row) through the print preview.</summary>
		private class GridPrintProvider : IPrintProvider
		{
			private readonly GridControl m_grid;
			/// <summary>
			/// A value of -1 means the header line is still to print. BeginPrint resets it, so each
			/// preview starts again from the header.
			/// </summary>
			private int m_row;

			public GridPrintProvider(GridControl grid)
			{
				m_grid = grid;
			}

			public void PrintPreview()
			{
				using (System.Drawing.Printing.PrintDocument document = new System.Drawing.Printing.PrintDocument())
				using (PrintPreviewDialog preview = new PrintPreviewDialog())
				{
					document.BeginPrint += delegate { m_row = -1; };
					document.PrintPage += OnPrintPage;
					preview.Document = document;
					preview.ShowDialog(m_grid.FindForm());
				}
			}

			private void OnPrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
			{
				float height = m_grid.Font.GetHeight(e.Graphics);
				// The page width is split evenly between the columns; Max(1, …) avoids dividing by
				// zero when there are none.
				float width = e.MarginBounds.Width / (float)Math.Max(1, m_grid.Columns.Count);
				// Lines are printed until the next one would cross the bottom margin, and m_row
				// carries over to the next page. With 3 rows and room for 2 lines, page 1 holds
				// the header and row 0, and page 2 holds rows 1 and 2.
				for (float y = e.MarginBounds.Top; m_row < m_grid.Rows.Count && y + height <= e.MarginBounds.Bottom; y += height, m_row++)
				{
					for (int column = 0; column < m_grid.Columns.Count; column++)
					{
						string text = m_row < 0 ? m_grid.Columns[column].HeaderText : Convert.ToString(m_grid.Rows[m_row].Cells[column].Value);
						e.Graphics.DrawString(text, m_grid.Font, Brushes.Black, new RectangleF(e.MarginBounds.Left + column * width, y, width, height));
					}
				}
				// Another page is requested while rows remain.
				e.HasMorePages = m_row < m_grid.Rows.Count;
			}
		}

		public string ContextName { get; private set; }

		public BaseDevExpressCustomizer Customizer
		{
			get { return m_customizer; }
		}

		public CommandProviderSet DefaultProviderSet
		{
			get { return m_defaultProviderSet; }
		}

		public ExplorerSelectionContainer SelectionSet
		{
			get { return m_selectionSet; }
			set { m_selectionSet = value; }
		}

		public string EmptyGridMessage { get; set; }
		public bool EnableExplorerObjectMenus { get; set; }

		public void SetContext(PropertyProvider provider, object context, bool reset)
		{
			m_provider = provider;
			m_customizer.State = DriverSupport.CreateState(provider, ContextName);
		}

		public void AddObject(object obj)
		{
			// The object is shown only at the next Apply.
			m_objects.Add(obj);
		}

		public void ClearObjects()
		{
			// The rows go first: their selection changes still read the objects.
			m_grid.DataSource = null;
			m_objects.Clear();
		}

		public ICollection GetObjects()
		{
			// A read-only wrapper over the live list, so later additions appear through it.
			return ArrayList.ReadOnly(m_objects);
		}

		/// <summary>The object shown in a row, or null.</summary>
		public object GetRowExplorerObject(int rowHandle)
		{
			DataRowView row = m_grid.GetRowItem(rowHandle) as DataRowView;
			if (row == null)
				return null;
			// The hidden index column gives the object's position in m_objects.
			return m_objects[(int)row[IndexColumn]];
		}

		/// <summary>Shows the objects added.</summary>
		public void Apply()
		{
			// The customizer's Apply runs first, so an empty state gets its defaults before its
			// columns are read.
			m_customizer.Apply();
			GridView view = m_grid.MainView as GridView;
			List<PropertyDefinition> defs = DriverSupport.Columns(m_customizer.State, m_provider);
			Hashtable values = DriverSupport.Values(m_provider, m_objects, defs);
			DataTable table = new DataTable();
			table.Columns.Add(IndexColumn, typeof(int));
			foreach (PropertyDefinition def in defs)
				table.Columns.Add(def.Key, typeof(string));
			for (int i = 0; i < m_objects.Count; i++)
			{
				DataRow row = table.NewRow();
				row[IndexColumn] = i;
				Hashtable objectValues = values[m_objects[i]] as Hashtable;
				foreach (PropertyDefinition def in defs)
					row[def.Key] = DriverSupport.CellText(m_provider, m_objects[i], def, objectValues == null ? null : objectValues[def.Key]);
				table.Rows.Add(row);
			}
			// The column and data source changes are grouped between BeginUpdate and EndUpdate so
			// the grid redraws once.
			m_grid.BeginUpdate();
			if (view != null)
			{
				view.Columns.Clear();
				List<GridColumn> columns = new List<GridColumn>();
				foreach (PropertyDefinition def in defs)
				{
					GridColumn column = new GridColumn();
					column.FieldName = def.Key;
					column.Name = def.Key;
					column.Caption = def.DisplayName;
					// The visible order follows the definitions. The index column gets no
					// GridColumn, so the view does not show it.
					column.VisibleIndex = columns.Count;
					// The values are shown, not edited here.
					column.OptionsColumn.AllowEdit = false;
					columns.Add(column);
				}
				view.Columns.AddRange(columns.ToArray());
			}
			m_grid.DataSource = table.DefaultView;
			m_grid.EndUpdate();
		}

		private void OnGridSelectionChanged(object sender, EventArgs e)
		{
			// Without a selection container the selection is not passed on.
			if (m_selectionSet == null)
				return;
			ArrayList selected = new ArrayList();
			foreach (DataGridViewRow row in m_grid.SelectedRows)
			{
				object obj = GetRowExplorerObject(row.Index);
				if (obj != null)
					selected.Add(obj);
			}
			m_selectionSet.Set(selected);
		}

		private void OnDrawEmpty(object sender, DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs e)
		{
			// Nothing is drawn without a message. Setting Handled stops the grid's own drawing of
			// the empty area.
			if (string.IsNullOrEmpty(EmptyGridMessage))
				return;
			TextRenderer.DrawText(e.Graphics, EmptyGridMessage, m_grid.Font, e.Bounds, SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.Top | TextFormatFlags.WordBreak);
			e.Handled = true;
		}

		private void OnMouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Right || !EnableExplorerObjectMenus || !m_customizer.HasCapability(Capability.ContextMenu))
				return;
			DriverSupport.ShowCommandMenu(m_grid, e.Location, m_selectionSet);
		}
	}
}
