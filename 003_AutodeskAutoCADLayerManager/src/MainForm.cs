/*
 * Runs a modal dialog for viewing and editing the layers of a drawing database: a filter tree on
 * the left chooses which rows the layer grid on the right shows, and toolbars, context menus and
 * check boxes act on either side. All layer and filter data lives in one LayerViewManager held in
 * mgr_, which every handler reads. RunForm builds the form, assigns mgr_, calls LoadConfiguration
 * to wire the tree and grid to it, and then shows the dialog; Apply and OK commit through mgr_.
 * Menu items compute their own enabled state in Update handlers, and toolbar buttons carry their
 * menu item in Tag, are refreshed on every application idle, and forward clicks to it. Splitter
 * position, tree visibility and column widths are read from user configuration in OnLoad and
 * written back in OnClosed.
 */
namespace Autodesk.AutoCAD.LayerManager
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Collections.Specialized;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;
	using System.Globalization;
	using System.Threading;
	using Autodesk.AutoCAD.Runtime;
	using Autodesk.AutoCAD.Internal;
	using Autodesk.AutoCAD.ApplicationServices;
	using Autodesk.AutoCAD.Internal.Forms;
	using Autodesk.AutoCAD.EditorInput;
	using Autodesk.AutoCAD.DatabaseServices;

	/// <summary>
	/// RunForm creates the form and assigns mgr_ before any message is pumped. The idle handler
	/// subscribed in the constructor dereferences mgr_, so a form created any other way must
	/// receive a manager before the first idle event.
	/// </summary>
	[
	ConfigurationSectionName("LayerManager")
	]
	public sealed class MainForm : Form
	{
		// Help IDs
		private const uint HIDC_LAYERMANAGER_INVERTFILTER_CHECKBOX = 2163410402u;
		/// <summary>
		/// These values are larger than int.MaxValue, so the constructor casts each one with
		/// unchecked when it registers it with helpProvider_.
		/// </summary>
		private const uint HIDC_LAYERMANAGER_APPLYTOTOOLBAR_CHECKBOX = 2163410181u;
		private const uint HIDC_LAYERMANAGER_FILTER_TREE = 2163410201u;
		private const uint HIDC_LAYERMANAGER_CURRENTLAYER_STATUSBAR = 2163409834u;
		private const uint HIDC_LAYERMANAGER_TOTAL_STATUSBAR = 2163410410u;
		private const uint HIDC_LAYERMANAGER_LAYERS_LISTVIEW = 2163409796u;
		private const uint HIDC_LAYERMANAGER_SETCURRENT_TBBTN = 2163410202u;
		private const uint HIDC_LAYERMANAGER_NEWLAYER_TBBTN = 2163409797u;
		private const uint HIDC_LAYERMANAGER_DELETELAYER_TBBTN = 2163410204u;
		private const uint HIDC_LAYERMANAGER_LAYERSTATEMANAGER_TBBTN = 2163409824u;
		private const uint HIDC_LAYERMANAGER_NEWFILTER_TBBTN = 2163410400u;
		private const uint HIDC_LAYERMANAGER_NEWGROUP_TBBTN = 2163410403u;
		private const uint HIDC_LAYERMANAGER_QUICKFILTER_TEXTBOX = 2163410408u;
		private const uint HIDC_LAYERMANAGER_INDICATE_LAYERS_IN_USE_CHECKBOX = 2163410409u;
		private const uint HIDC_APPLY = 2180515202u;

		/// <summary>
		/// Shared state for every handler: the current view, current filter and layer, all layers
		/// and the commit logic. It is assigned by RunForm, not by the constructor, and is disposed
		/// in Dispose.
		/// </summary>
		private LayerViewManager mgr_;

		/// <summary>
		/// Name of the configuration subsection holding one width per grid column, keyed by the
		/// column's MappingName. OnLoad reads it and OnClosed writes it.
		/// </summary>
		private const string PrefTagColumnWidths = "ColumnWidths";
		/// <summary>
		/// Width in pixels kept free for the layer list to the right of the splitter. For a form
		/// 800 wide, the splitter's absolute left edge is clamped to at most 600.
		/// </summary>
		private const int MinListWidth = 200;

		private Button btnOK_;
		private Button btnCancel_;
		private Button btnApply_;
		private Panel panel_;
		private System.Windows.Forms.StatusBar statusBar_;
		private Splitter splitter_;
		private ToolBar tbTree_;
		private ToolBar tbList_;
		private LayerGrid gridLayers_;
		private FilterTree tvFilters_;
		private ContextMenu cmLayerView_;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem8;
		private ContextMenu cmTreeView_;
		private System.Windows.Forms.MenuItem menuItem10;
		private System.Windows.Forms.StatusBar statusBarOverall_;
		private CheckBox checkBoxInvert_;
		private ToolBarButton tbbtnNewFilter_;
		private ToolBarButton tbbtnNewGroup_;
		private ToolBarButton separator1_;
		private ToolBarButton tbbtnNewLayer_;
		private ToolBarButton tbbtnDeleteLayer_;
		private ToolBarButton tbbtnCurrentLayer_;
		private ToolBarButton tbbtnLayerStates_;
		private Button btnHelp_;
		private CheckBox checkBoxApplyToToolbars_;
		private ImageList imageList1_;
		private ImageList imageList2_;
		private MenuItem ID_MENUITEM_TREECTX_NEWFILTER;
		private MenuItem ID_MENUITEM_TREECTX_NEWGROUP;
		private MenuItem ID_MENUITEM_TREECTX_RENAME;
		internal MenuItem ID_MENUITEM_TREECTX_DELETE;
		private MenuItem ID_MENUITEM_TREECTX_PROPERTIES;
		private System.Windows.Forms.MenuItem menuItem11;
		private System.Windows.Forms.MenuItem menuItem12;
		private MenuItem ID_MENUITEM_TREECTX_VISIBILITY;
		private MenuItem ID_MENUITEM_TREECTX_VISIBILITY_OFF;
		private System.Windows.Forms.MenuItem menuItem13;
		private MenuItem ID_MENUITEM_TREECTX_LOCK;
		private MenuItem ID_MENUITEM_LISTCTX_MAKECURRENT;
		internal MenuItem ID_MENUITEM_LISTCTX_NEWLAYER;
		private MenuItem ID_MENUITEM_LISTCTX_SELECTALL;
		private MenuItem ID_MENUITEM_LISTCTX_CLEARALL;
		private MenuItem ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT;
		private MenuItem ID_MENUITEM_LISTCTX_INVERTSELECTION;
		private MenuItem ID_MENUITEM_LISTCTX_SAVELAYERSTATES;
		private MenuItem ID_MENUITEM_TREECTX_VISIBILITY_FROZEN;
		private MenuItem ID_MENUITEM_TREECTX_LOCK_LOCK;
		private MenuItem ID_MENUITEM_TREECTX_LOCK_UNLOCK;
		private MenuItem ID_MENUITEM_TREECTX_VIEWPORT;
		private MenuItem ID_MENUITEM_TREECTX_VIEWPORT_FREEZE;
		private MenuItem ID_MENUITEM_TREECTX_VIEWPORT_THAW;
		private MenuItem ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP;
		private MenuItem ID_MENUITEM_TREECTX_SELECTLAYERS;
		private MenuItem ID_MENUITEM_TREECTX_SELECTLAYERS_ADD;
		private MenuItem ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE;
		private MenuItem ID_MENUITEM_LISTCTX_INVERTLAYERFILTER;
		private MenuItem ID_MENUITEM_LISTCTX_LAYERFILTERS;
		private System.Windows.Forms.MenuItem menuItem1;
		internal MenuItem ID_MENUITEM_LISTCTX_DELETELAYER;
		private MenuItem ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION;
		private MenuItem ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER;
		private MenuItem ID_MENUITEM_LISTCTX_RESTORELAYERSTATE;
		private MenuItem ID_MENUITEM_TREECTX_ISOLATEGROUP;
		private MenuItem ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS;
		private MenuItem ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY;
		private MenuItem ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST;
		private System.ComponentModel.IContainer components;

		private StatusBarPanel statusBarPanelOverall_;
		private StatusBarPanel statusBarPanelCurrent_;
		/// <summary>
		/// Holds the splitter position to return to while the tree is hidden, because hiding sets
		/// the position to 0. RestoreTree uses it to reopen the tree, and OnClosed saves it in
		/// place of 0.
		/// </summary>
		private int defaultSplitPosition_;
		private ContextMenu cmGridHeader_;
		private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider_;
		private MenuItem ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS;
		private MenuItem ID_LISTHEADERCTX_MAXIMIZECOLUMN;
		private System.Windows.Forms.MenuItem menuItem2;
		private MenuItem ID_MENUITEM_LISTCTX_SHOWFILTERTREE;
		/// <summary>
		/// Whether the filter tree is shown. It is false only after the tree was collapsed to
		/// position 0 through the show-filter-tree menu item or by the saved configuration.
		/// </summary>
		private bool showFilterTree_ = true;
		private MenuItem ID_MENUITEM_TREECTX_VISIBILITY_ON;
		private MenuItem ID_MENUITEM_TREECTX_VISIBILITY_THAWED;
		private TextBox editQuickFilter_;
		private CheckBox checkBoxLayerUsage_;
		private Panel panelFilter_;
		/// <summary>
		/// True only while OnToolbarButtonClick is forwarding a click. The new-filter and new-group
		/// handlers read it to add at the root of the tree instead of under the current filter.
		/// </summary>
		private bool toolBarClick_;

		[DllImport("User32.dll")]
		static extern bool EnableWindow(IntPtr hWnd, bool bEnable);

		/// <summary>
		/// The help provider is created before InitializeComponent so it exists when the controls
		/// are registered. After layout, the designer's split position becomes the default, and the
		/// image strips are loaded and indexed.
		/// </summary>
		internal MainForm()
		{
			// This call is required by the Windows Form Designer.
			helpProvider_ = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
			helpProvider_.HelpFileName = HelpFile;
			helpProvider_.HelpTopic = "LayerPropertiesManager";
			InitializeComponent();
			
			// Captured before OnLoad applies the saved configuration, so this is the designer
			// layout's position.
			defaultSplitPosition_ = splitter_.SplitPosition;

			// AddStrip cuts each bitmap into images of the list's ImageSize. imageList1_ serves
			// the tree and grid, and imageList2_ serves both toolbars.
			imageList1_.Images.AddStrip(
				(Bitmap)GlobalResources.GetObject("ListView_Images"));
			imageList2_.Images.AddStrip(
				(Bitmap)GlobalResources.GetObject("MainBar_Images"));

			tbTree_.ImageList = imageList2_;
			tbList_.ImageList = imageList2_;

			// These indexes into the MainBar strip replace the ImageIndex values that
			// InitializeComponent took from resources.
			tbbtnNewFilter_.ImageIndex = 1;
			tbbtnNewGroup_.ImageIndex = 0;
			tbbtnLayerStates_.ImageIndex = 3;

			tbbtnNewLayer_.ImageIndex = 5;
			tbbtnDeleteLayer_.ImageIndex = 4;
			tbbtnCurrentLayer_.ImageIndex = 7;

			// Application.Idle is a static event, so it keeps this form reachable until Dispose
			// removes the handler.
			System.Windows.Forms.Application.Idle += new EventHandler(Application_Idle);

			// Each control gets its context help ID. The unchecked cast keeps the bit pattern of
			// values above int.MaxValue.
			helpProvider_.Add(checkBoxInvert_, unchecked((int)HIDC_LAYERMANAGER_INVERTFILTER_CHECKBOX));
			helpProvider_.Add(checkBoxApplyToToolbars_, unchecked((int)HIDC_LAYERMANAGER_APPLYTOTOOLBAR_CHECKBOX));
			helpProvider_.Add(tvFilters_, unchecked((int)HIDC_LAYERMANAGER_FILTER_TREE));
			helpProvider_.Add(gridLayers_, unchecked((int)HIDC_LAYERMANAGER_LAYERS_LISTVIEW));
			helpProvider_.Add(statusBar_, unchecked((int)HIDC_LAYERMANAGER_CURRENTLAYER_STATUSBAR));
			helpProvider_.Add(statusBarOverall_, unchecked((int)HIDC_LAYERMANAGER_TOTAL_STATUSBAR));
			helpProvider_.Add(tbbtnNewLayer_, unchecked((int)HIDC_LAYERMANAGER_NEWLAYER_TBBTN));
			helpProvider_.Add(tbbtnDeleteLayer_, unchecked((int)HIDC_LAYERMANAGER_DELETELAYER_TBBTN));
			helpProvider_.Add(tbbtnLayerStates_, unchecked((int)HIDC_LAYERMANAGER_LAYERSTATEMANAGER_TBBTN));
			helpProvider_.Add(tbbtnCurrentLayer_, unchecked((int)HIDC_LAYERMANAGER_SETCURRENT_TBBTN));
			helpProvider_.Add(tbbtnNewFilter_, unchecked((int)HIDC_LAYERMANAGER_NEWFILTER_TBBTN));
			helpProvider_.Add(tbbtnNewGroup_, unchecked((int)HIDC_LAYERMANAGER_NEWGROUP_TBBTN));
			helpProvider_.Add(editQuickFilter_, unchecked((int)HIDC_LAYERMANAGER_QUICKFILTER_TEXTBOX));
			helpProvider_.Add(checkBoxLayerUsage_, unchecked((int)HIDC_LAYERMANAGER_INDICATE_LAYERS_IN_USE_CHECKBOX));

			helpProvider_.Add(btnOK_, 65537);
			helpProvider_.Add(btnCancel_, 65538);
			helpProvider_.Add(btnHelp_, 65539);
			helpProvider_.Add(btnApply_, unchecked((int)HIDC_APPLY));

			helpProvider_.HelpTopic = "LayerPropertiesManager";
		}

		/// <summary>
		/// Removing the handler with a new delegate works because delegates compare equal on target
		/// and method. Without the removal, the static Idle event would keep calling into a
		/// disposed form.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				((IDisposable)mgr_).Dispose();
				System.Windows.Forms.Application.Idle -= new EventHandler(Application_Idle);
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(MainForm));
			this.panel_ = new System.Windows.Forms.Panel();
			this.gridLayers_ = new Autodesk.AutoCAD.LayerManager.LayerGrid();
			this.cmLayerView_ = new ContextMenu();
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE = new MenuItem();
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST = new MenuItem();
			this.menuItem2 = new MenuItem();
			this.ID_MENUITEM_LISTCTX_MAKECURRENT = new MenuItem();
			this.ID_MENUITEM_LISTCTX_NEWLAYER = new MenuItem();
			this.ID_MENUITEM_LISTCTX_DELETELAYER = new MenuItem();
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION = new MenuItem();
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER = new MenuItem();
			this.menuItem3 = new MenuItem();
			this.ID_MENUITEM_LISTCTX_SELECTALL = new MenuItem();
			this.ID_MENUITEM_LISTCTX_CLEARALL = new MenuItem();
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT = new MenuItem();
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION = new MenuItem();
			this.menuItem8 = new MenuItem();
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER = new MenuItem();
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS = new MenuItem();
			this.menuItem1 = new MenuItem();
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES = new MenuItem();
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE = new MenuItem();
			this.splitter_ = new System.Windows.Forms.Splitter();
			this.panelFilter_ = new System.Windows.Forms.Panel();
			this.editQuickFilter_ = new System.Windows.Forms.TextBox();
			this.tvFilters_ = new Autodesk.AutoCAD.LayerManager.FilterTree();
			this.cmTreeView_ = new ContextMenu();
			this.ID_MENUITEM_TREECTX_VISIBILITY = new MenuItem();
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON = new MenuItem();
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF = new MenuItem();
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED = new MenuItem();
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN = new MenuItem();
			this.ID_MENUITEM_TREECTX_LOCK = new MenuItem();
			this.ID_MENUITEM_TREECTX_LOCK_LOCK = new MenuItem();
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK = new MenuItem();
			this.ID_MENUITEM_TREECTX_VIEWPORT = new MenuItem();
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE = new MenuItem();
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW = new MenuItem();
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP = new MenuItem();
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS = new MenuItem();
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY = new MenuItem();
			this.menuItem13 = new MenuItem();
			this.ID_MENUITEM_TREECTX_NEWFILTER = new MenuItem();
			this.ID_MENUITEM_TREECTX_NEWGROUP = new MenuItem();
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP = new MenuItem();
			this.menuItem11 = new MenuItem();
			this.ID_MENUITEM_TREECTX_RENAME = new MenuItem();
			this.ID_MENUITEM_TREECTX_DELETE = new MenuItem();
			this.menuItem12 = new MenuItem();
			this.ID_MENUITEM_TREECTX_PROPERTIES = new MenuItem();
			this.ID_MENUITEM_TREECTX_SELECTLAYERS = new MenuItem();
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD = new MenuItem();
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE = new MenuItem();
			this.menuItem10 = new MenuItem();
			this.statusBar_ = new System.Windows.Forms.StatusBar();
			this.statusBarPanelCurrent_ = new System.Windows.Forms.StatusBarPanel();
			this.btnOK_ = new System.Windows.Forms.Button();
			this.btnCancel_ = new System.Windows.Forms.Button();
			this.btnApply_ = new System.Windows.Forms.Button();
			this.tbTree_ = new Autodesk.AutoCAD.LayerManager.ToolBar();
			this.tbbtnNewFilter_ = new ToolBarButton();
			this.tbbtnNewGroup_ = new ToolBarButton();
			this.separator1_ = new ToolBarButton();
			this.tbbtnLayerStates_ = new ToolBarButton();
			this.tbList_ = new Autodesk.AutoCAD.LayerManager.ToolBar();
			this.tbbtnNewLayer_ = new ToolBarButton();
			this.tbbtnDeleteLayer_ = new ToolBarButton();
			this.tbbtnCurrentLayer_ = new ToolBarButton();
			this.imageList1_ = new System.Windows.Forms.ImageList(this.components);
			this.statusBarOverall_ = new System.Windows.Forms.StatusBar();
			this.statusBarPanelOverall_ = new System.Windows.Forms.StatusBarPanel();
			this.btnHelp_ = new System.Windows.Forms.Button();
			this.checkBoxInvert_ = new System.Windows.Forms.CheckBox();
			this.checkBoxApplyToToolbars_ = new System.Windows.Forms.CheckBox();
			this.imageList2_ = new System.Windows.Forms.ImageList(this.components);
			this.cmGridHeader_ = new ContextMenu();
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS = new MenuItem();
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN = new MenuItem();
			this.checkBoxLayerUsage_ = new System.Windows.Forms.CheckBox();
			this.panel_.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridLayers_)).BeginInit();
			this.panelFilter_.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelCurrent_)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelOverall_)).BeginInit();
			this.SuspendLayout();
			// 
			// panel_
			// 
			this.panel_.AccessibleDescription = resources.GetString("panel_.AccessibleDescription");
			this.panel_.AccessibleName = resources.GetString("panel_.AccessibleName");
			this.panel_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("panel_.Anchor")));
			this.panel_.AutoScroll = ((bool)(resources.GetObject("panel_.AutoScroll")));
			this.panel_.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("panel_.AutoScrollMargin")));
			this.panel_.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("panel_.AutoScrollMinSize")));
			this.panel_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panel_.BackgroundImage")));
			this.panel_.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.gridLayers_,
																				 this.splitter_,
																				 this.panelFilter_});
			this.panel_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panel_.Dock")));
			this.panel_.Enabled = ((bool)(resources.GetObject("panel_.Enabled")));
			this.panel_.Font = ((System.Drawing.Font)(resources.GetObject("panel_.Font")));
			this.panel_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panel_.ImeMode")));
			this.panel_.Location = ((System.Drawing.Point)(resources.GetObject("panel_.Location")));
			this.panel_.Name = "panel_";
			this.panel_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panel_.RightToLeft")));
			this.panel_.Size = ((System.Drawing.Size)(resources.GetObject("panel_.Size")));
			this.panel_.TabIndex = ((int)(resources.GetObject("panel_.TabIndex")));
			this.panel_.Text = resources.GetString("panel_.Text");
			this.panel_.Visible = ((bool)(resources.GetObject("panel_.Visible")));
			// 
			// gridLayers_
			// 
			this.gridLayers_.AccessibleDescription = resources.GetString("gridLayers_.AccessibleDescription");
			this.gridLayers_.AccessibleName = resources.GetString("gridLayers_.AccessibleName");
			this.gridLayers_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("gridLayers_.Anchor")));
			this.gridLayers_.BackgroundColor = System.Drawing.SystemColors.Window;
			this.gridLayers_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("gridLayers_.BackgroundImage")));
			this.gridLayers_.CaptionBackColor = System.Drawing.SystemColors.Control;
			this.gridLayers_.CaptionFont = ((System.Drawing.Font)(resources.GetObject("gridLayers_.CaptionFont")));
			this.gridLayers_.CaptionText = resources.GetString("gridLayers_.CaptionText");
			this.gridLayers_.CaptionVisible = false;
			this.gridLayers_.ContextMenu = this.cmLayerView_;
			this.gridLayers_.DataMember = "";
			this.gridLayers_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("gridLayers_.Dock")));
			this.gridLayers_.Enabled = ((bool)(resources.GetObject("gridLayers_.Enabled")));
			this.gridLayers_.Font = ((System.Drawing.Font)(resources.GetObject("gridLayers_.Font")));
			this.gridLayers_.HeaderFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.gridLayers_.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.gridLayers_.IgnoreEndEdit = false;
			this.gridLayers_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("gridLayers_.ImeMode")));
			this.gridLayers_.Location = ((System.Drawing.Point)(resources.GetObject("gridLayers_.Location")));
			this.gridLayers_.Name = "gridLayers_";
			this.gridLayers_.ParentRowsVisible = false;
			this.gridLayers_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("gridLayers_.RightToLeft")));
			this.gridLayers_.RowHeadersVisible = false;
			this.gridLayers_.Size = ((System.Drawing.Size)(resources.GetObject("gridLayers_.Size")));
			this.gridLayers_.TabIndex = ((int)(resources.GetObject("gridLayers_.TabIndex")));
			this.gridLayers_.Visible = ((bool)(resources.GetObject("gridLayers_.Visible")));
			this.gridLayers_.ContextMenuPopping += new Autodesk.AutoCAD.LayerManager.BaseGrid.ContextMenuPoppingHandler(this.gridLayers__ContextMenuPopping);
			// 
			// cmLayerView_
			// 
			this.cmLayerView_.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE,
																						 this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST,
																						 this.menuItem2,
																						 this.ID_MENUITEM_LISTCTX_MAKECURRENT,
																						 this.ID_MENUITEM_LISTCTX_NEWLAYER,
																						 this.ID_MENUITEM_LISTCTX_DELETELAYER,
																						 this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION,
																						 this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER,
																						 this.menuItem3,
																						 this.ID_MENUITEM_LISTCTX_SELECTALL,
																						 this.ID_MENUITEM_LISTCTX_CLEARALL,
																						 this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT,
																						 this.ID_MENUITEM_LISTCTX_INVERTSELECTION,
																						 this.menuItem8,
																						 this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER,
																						 this.ID_MENUITEM_LISTCTX_LAYERFILTERS,
																						 this.menuItem1,
																						 this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES,
																						 this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE});
			this.cmLayerView_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmLayerView_.RightToLeft")));
			// 
			// ID_MENUITEM_LISTCTX_SHOWFILTERTREE
			// 
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Enabled")));
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Index = 0;
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Shortcut")));
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SHOWFILTERTREE.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Text = resources.GetString("ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Text");
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Visible")));
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE_Click);
			this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_SHOWFILTERTREE_Update);
			// 
			// ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST
			// 
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Enabled")));
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Index = 1;
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Shortcut")));
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Text = resources.GetString("ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Text");
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Visible")));
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST_Click);
			this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST_Update);
			// 
			// menuItem2
			// 
			this.menuItem2.Enabled = ((bool)(resources.GetObject("menuItem2.Enabled")));
			this.menuItem2.Index = 2;
			this.menuItem2.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem2.Shortcut")));
			this.menuItem2.ShowShortcut = ((bool)(resources.GetObject("menuItem2.ShowShortcut")));
			this.menuItem2.Text = resources.GetString("menuItem2.Text");
			this.menuItem2.Visible = ((bool)(resources.GetObject("menuItem2.Visible")));
			// 
			// ID_MENUITEM_LISTCTX_MAKECURRENT
			// 
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_MAKECURRENT.Enabled")));
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Index = 3;
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_MAKECURRENT.Shortcut")));
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_MAKECURRENT.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Text = resources.GetString("ID_MENUITEM_LISTCTX_MAKECURRENT.Text");
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_MAKECURRENT.Visible")));
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_MAKECURRENT_Click);
			this.ID_MENUITEM_LISTCTX_MAKECURRENT.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_MAKECURRENT_Update);
			// 
			// ID_MENUITEM_LISTCTX_NEWLAYER
			// 
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_NEWLAYER.Enabled")));
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Index = 4;
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_NEWLAYER.Shortcut")));
			this.ID_MENUITEM_LISTCTX_NEWLAYER.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_NEWLAYER.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Text = resources.GetString("ID_MENUITEM_LISTCTX_NEWLAYER.Text");
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_NEWLAYER.Visible")));
			this.ID_MENUITEM_LISTCTX_NEWLAYER.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_NEWLAYER_Click);
			// 
			// ID_MENUITEM_LISTCTX_DELETELAYER
			// 
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DELETELAYER.Enabled")));
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Index = 5;
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_DELETELAYER.Shortcut")));
			this.ID_MENUITEM_LISTCTX_DELETELAYER.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DELETELAYER.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Text = resources.GetString("ID_MENUITEM_LISTCTX_DELETELAYER.Text");
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_DELETELAYER.Visible")));
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_DELETELAYER_Click);
			this.ID_MENUITEM_LISTCTX_DELETELAYER.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_DELETELAYER_Update);
			// 
			// ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION
			// 
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Enabled")));
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Index = 6;
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Shortcut")));
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Text = resources.GetString("ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Text");
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Visible")));
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION_Click);
			this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION_Update);
			// 
			// ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER
			// 
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Enabled")));
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Index = 7;
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Shortcut")));
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Text = resources.GetString("ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Text");
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Visible")));
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER_Click);
			this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER_Update);
			// 
			// menuItem3
			// 
			this.menuItem3.Enabled = ((bool)(resources.GetObject("menuItem3.Enabled")));
			this.menuItem3.Index = 8;
			this.menuItem3.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem3.Shortcut")));
			this.menuItem3.ShowShortcut = ((bool)(resources.GetObject("menuItem3.ShowShortcut")));
			this.menuItem3.Text = resources.GetString("menuItem3.Text");
			this.menuItem3.Visible = ((bool)(resources.GetObject("menuItem3.Visible")));
			// 
			// ID_MENUITEM_LISTCTX_SELECTALL
			// 
			this.ID_MENUITEM_LISTCTX_SELECTALL.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALL.Enabled")));
			this.ID_MENUITEM_LISTCTX_SELECTALL.Index = 9;
			this.ID_MENUITEM_LISTCTX_SELECTALL.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALL.Shortcut")));
			this.ID_MENUITEM_LISTCTX_SELECTALL.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALL.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_SELECTALL.Text = resources.GetString("ID_MENUITEM_LISTCTX_SELECTALL.Text");
			this.ID_MENUITEM_LISTCTX_SELECTALL.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALL.Visible")));
			this.ID_MENUITEM_LISTCTX_SELECTALL.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_SELECTALL_Click);
			this.ID_MENUITEM_LISTCTX_SELECTALL.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_SELECTALL_Update);
			// 
			// ID_MENUITEM_LISTCTX_CLEARALL
			// 
			this.ID_MENUITEM_LISTCTX_CLEARALL.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CLEARALL.Enabled")));
			this.ID_MENUITEM_LISTCTX_CLEARALL.Index = 10;
			this.ID_MENUITEM_LISTCTX_CLEARALL.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_CLEARALL.Shortcut")));
			this.ID_MENUITEM_LISTCTX_CLEARALL.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CLEARALL.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_CLEARALL.Text = resources.GetString("ID_MENUITEM_LISTCTX_CLEARALL.Text");
			this.ID_MENUITEM_LISTCTX_CLEARALL.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_CLEARALL.Visible")));
			this.ID_MENUITEM_LISTCTX_CLEARALL.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_CLEARALL_Click);
			this.ID_MENUITEM_LISTCTX_CLEARALL.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_CLEARALL_Update);
			// 
			// ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT
			// 
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Enabled")));
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Index = 11;
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Shortcut")));
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Text = resources.GetString("ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Text");
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Visible")));
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT_Click);
			this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT_Update);
			// 
			// ID_MENUITEM_LISTCTX_INVERTSELECTION
			// 
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTSELECTION.Enabled")));
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Index = 12;
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTSELECTION.Shortcut")));
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTSELECTION.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Text = resources.GetString("ID_MENUITEM_LISTCTX_INVERTSELECTION.Text");
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTSELECTION.Visible")));
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_INVERTSELECTION_Click);
			this.ID_MENUITEM_LISTCTX_INVERTSELECTION.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_INVERTSELECTION_Update);
			// 
			// menuItem8
			// 
			this.menuItem8.Enabled = ((bool)(resources.GetObject("menuItem8.Enabled")));
			this.menuItem8.Index = 13;
			this.menuItem8.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem8.Shortcut")));
			this.menuItem8.ShowShortcut = ((bool)(resources.GetObject("menuItem8.ShowShortcut")));
			this.menuItem8.Text = resources.GetString("menuItem8.Text");
			this.menuItem8.Visible = ((bool)(resources.GetObject("menuItem8.Visible")));
			// 
			// ID_MENUITEM_LISTCTX_INVERTLAYERFILTER
			// 
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Enabled")));
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Index = 14;
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Shortcut")));
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Text = resources.GetString("ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Text");
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Visible")));
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER_Click);
			this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_INVERTLAYERFILTER_Update);
			// 
			// ID_MENUITEM_LISTCTX_LAYERFILTERS
			// 
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_LAYERFILTERS.Enabled")));
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Index = 15;
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_LAYERFILTERS.Shortcut")));
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_LAYERFILTERS.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Text = resources.GetString("ID_MENUITEM_LISTCTX_LAYERFILTERS.Text");
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_LAYERFILTERS.Visible")));
			this.ID_MENUITEM_LISTCTX_LAYERFILTERS.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_LAYERFILTERS_Update);
			// 
			// menuItem1
			// 
			this.menuItem1.Enabled = ((bool)(resources.GetObject("menuItem1.Enabled")));
			this.menuItem1.Index = 16;
			this.menuItem1.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem1.Shortcut")));
			this.menuItem1.ShowShortcut = ((bool)(resources.GetObject("menuItem1.ShowShortcut")));
			this.menuItem1.Text = resources.GetString("menuItem1.Text");
			this.menuItem1.Visible = ((bool)(resources.GetObject("menuItem1.Visible")));
			// 
			// ID_MENUITEM_LISTCTX_SAVELAYERSTATES
			// 
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Enabled")));
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Index = 17;
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Shortcut")));
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SAVELAYERSTATES.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Text = resources.GetString("ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Text");
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Visible")));
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES_Click);
			this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_SAVELAYERSTATES_Update);
			// 
			// ID_MENUITEM_LISTCTX_RESTORELAYERSTATE
			// 
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Enabled")));
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Index = 18;
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Shortcut")));
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.ShowShortcut")));
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Text = resources.GetString("ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Text");
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Visible = ((bool)(resources.GetObject("ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Visible")));
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Click += new System.EventHandler(this.ID_MENUITEM_LISTCTX_LAYERSTATEMANAGER_Click);
			this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE_Update);
			// 
			// splitter_
			// 
			this.splitter_.AccessibleDescription = resources.GetString("splitter_.AccessibleDescription");
			this.splitter_.AccessibleName = resources.GetString("splitter_.AccessibleName");
			this.splitter_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("splitter_.Anchor")));
			this.splitter_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("splitter_.BackgroundImage")));
			this.splitter_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("splitter_.Dock")));
			this.splitter_.Enabled = ((bool)(resources.GetObject("splitter_.Enabled")));
			this.splitter_.Font = ((System.Drawing.Font)(resources.GetObject("splitter_.Font")));
			this.splitter_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("splitter_.ImeMode")));
			this.splitter_.Location = ((System.Drawing.Point)(resources.GetObject("splitter_.Location")));
			this.splitter_.MinExtra = ((int)(resources.GetObject("splitter_.MinExtra")));
			this.splitter_.MinSize = ((int)(resources.GetObject("splitter_.MinSize")));
			this.splitter_.Name = "splitter_";
			this.splitter_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("splitter_.RightToLeft")));
			this.splitter_.Size = ((System.Drawing.Size)(resources.GetObject("splitter_.Size")));
			this.splitter_.TabIndex = ((int)(resources.GetObject("splitter_.TabIndex")));
			this.splitter_.TabStop = false;
			this.splitter_.Visible = ((bool)(resources.GetObject("splitter_.Visible")));
			this.splitter_.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter__SplitterMoved);
			// 
			// panelFilter_
			// 
			this.panelFilter_.AccessibleDescription = resources.GetString("panelFilter_.AccessibleDescription");
			this.panelFilter_.AccessibleName = resources.GetString("panelFilter_.AccessibleName");
			this.panelFilter_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("panelFilter_.Anchor")));
			this.panelFilter_.AutoScroll = ((bool)(resources.GetObject("panelFilter_.AutoScroll")));
			this.panelFilter_.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("panelFilter_.AutoScrollMargin")));
			this.panelFilter_.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("panelFilter_.AutoScrollMinSize")));
			this.panelFilter_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panelFilter_.BackgroundImage")));
			this.panelFilter_.Controls.AddRange(new System.Windows.Forms.Control[] {
																					   this.editQuickFilter_,
																					   this.tvFilters_});
			this.panelFilter_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panelFilter_.Dock")));
			this.panelFilter_.Enabled = ((bool)(resources.GetObject("panelFilter_.Enabled")));
			this.panelFilter_.Font = ((System.Drawing.Font)(resources.GetObject("panelFilter_.Font")));
			this.panelFilter_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panelFilter_.ImeMode")));
			this.panelFilter_.Location = ((System.Drawing.Point)(resources.GetObject("panelFilter_.Location")));
			this.panelFilter_.Name = "panelFilter_";
			this.panelFilter_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panelFilter_.RightToLeft")));
			this.panelFilter_.Size = ((System.Drawing.Size)(resources.GetObject("panelFilter_.Size")));
			this.panelFilter_.TabIndex = ((int)(resources.GetObject("panelFilter_.TabIndex")));
			this.panelFilter_.Text = resources.GetString("panelFilter_.Text");
			this.panelFilter_.Visible = ((bool)(resources.GetObject("panelFilter_.Visible")));
			// 
			// editQuickFilter_
			// 
			this.editQuickFilter_.AccessibleDescription = resources.GetString("editQuickFilter_.AccessibleDescription");
			this.editQuickFilter_.AccessibleName = resources.GetString("editQuickFilter_.AccessibleName");
			this.editQuickFilter_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("editQuickFilter_.Anchor")));
			this.editQuickFilter_.AutoSize = ((bool)(resources.GetObject("editQuickFilter_.AutoSize")));
			this.editQuickFilter_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("editQuickFilter_.BackgroundImage")));
			this.editQuickFilter_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("editQuickFilter_.Dock")));
			this.editQuickFilter_.Enabled = ((bool)(resources.GetObject("editQuickFilter_.Enabled")));
			this.editQuickFilter_.Font = ((System.Drawing.Font)(resources.GetObject("editQuickFilter_.Font")));
			this.editQuickFilter_.ForeColor = System.Drawing.SystemColors.GrayText;
			this.editQuickFilter_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("editQuickFilter_.ImeMode")));
			this.editQuickFilter_.Location = ((System.Drawing.Point)(resources.GetObject("editQuickFilter_.Location")));
			this.editQuickFilter_.MaxLength = ((int)(resources.GetObject("editQuickFilter_.MaxLength")));
			this.editQuickFilter_.Multiline = ((bool)(resources.GetObject("editQuickFilter_.Multiline")));
			this.editQuickFilter_.Name = "editQuickFilter_";
			this.editQuickFilter_.PasswordChar = ((char)(resources.GetObject("editQuickFilter_.PasswordChar")));
			this.editQuickFilter_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("editQuickFilter_.RightToLeft")));
			this.editQuickFilter_.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("editQuickFilter_.ScrollBars")));
			this.editQuickFilter_.Size = ((System.Drawing.Size)(resources.GetObject("editQuickFilter_.Size")));
			this.editQuickFilter_.TabIndex = ((int)(resources.GetObject("editQuickFilter_.TabIndex")));
			this.editQuickFilter_.Text = resources.GetString("editQuickFilter_.Text");
			this.editQuickFilter_.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("editQuickFilter_.TextAlign")));
			this.editQuickFilter_.Visible = ((bool)(resources.GetObject("editQuickFilter_.Visible")));
			this.editQuickFilter_.WordWrap = ((bool)(resources.GetObject("editQuickFilter_.WordWrap")));
			this.editQuickFilter_.TextChanged += new System.EventHandler(this.editQuickFilter__TextChanged);
			this.editQuickFilter_.Leave += new System.EventHandler(this.editQuickFilter__Leave);
			this.editQuickFilter_.Enter += new System.EventHandler(this.editQuickFilter__Enter);
			// 
			// tvFilters_
			// 
			this.tvFilters_.AccessibleDescription = resources.GetString("tvFilters_.AccessibleDescription");
			this.tvFilters_.AccessibleName = resources.GetString("tvFilters_.AccessibleName");
			this.tvFilters_.AllowDrop = true;
			this.tvFilters_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tvFilters_.Anchor")));
			this.tvFilters_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tvFilters_.BackgroundImage")));
			this.tvFilters_.ContextMenu = this.cmTreeView_;
			this.tvFilters_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tvFilters_.Dock")));
			this.tvFilters_.Enabled = ((bool)(resources.GetObject("tvFilters_.Enabled")));
			this.tvFilters_.Font = ((System.Drawing.Font)(resources.GetObject("tvFilters_.Font")));
			this.tvFilters_.HideSelection = false;
			this.tvFilters_.HighlightedNode = null;
			this.tvFilters_.ImageIndex = ((int)(resources.GetObject("tvFilters_.ImageIndex")));
			this.tvFilters_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tvFilters_.ImeMode")));
			this.tvFilters_.Indent = ((int)(resources.GetObject("tvFilters_.Indent")));
			this.tvFilters_.ItemHeight = ((int)(resources.GetObject("tvFilters_.ItemHeight")));
			this.tvFilters_.LabelEdit = true;
			this.tvFilters_.Location = ((System.Drawing.Point)(resources.GetObject("tvFilters_.Location")));
			this.tvFilters_.Name = "tvFilters_";
			this.tvFilters_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tvFilters_.RightToLeft")));
			this.tvFilters_.SelectedImageIndex = ((int)(resources.GetObject("tvFilters_.SelectedImageIndex")));
			this.tvFilters_.Size = ((System.Drawing.Size)(resources.GetObject("tvFilters_.Size")));
			this.tvFilters_.Sorted = true;
			this.tvFilters_.TabIndex = ((int)(resources.GetObject("tvFilters_.TabIndex")));
			this.tvFilters_.Text = resources.GetString("tvFilters_.Text");
			this.tvFilters_.Visible = ((bool)(resources.GetObject("tvFilters_.Visible")));
			this.tvFilters_.DoubleClick += new System.EventHandler(this.tvFilters__DoubleClick);
			// 
			// cmTreeView_
			// 
			this.cmTreeView_.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.ID_MENUITEM_TREECTX_VISIBILITY,
																						this.ID_MENUITEM_TREECTX_LOCK,
																						this.ID_MENUITEM_TREECTX_VIEWPORT,
																						this.ID_MENUITEM_TREECTX_ISOLATEGROUP,
																						this.menuItem13,
																						this.ID_MENUITEM_TREECTX_NEWFILTER,
																						this.ID_MENUITEM_TREECTX_NEWGROUP,
																						this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP,
																						this.menuItem11,
																						this.ID_MENUITEM_TREECTX_RENAME,
																						this.ID_MENUITEM_TREECTX_DELETE,
																						this.menuItem12,
																						this.ID_MENUITEM_TREECTX_PROPERTIES,
																						this.ID_MENUITEM_TREECTX_SELECTLAYERS});
			this.cmTreeView_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmTreeView_.RightToLeft")));
			// 
			// ID_MENUITEM_TREECTX_VISIBILITY
			// 
			this.ID_MENUITEM_TREECTX_VISIBILITY.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY.Enabled")));
			this.ID_MENUITEM_TREECTX_VISIBILITY.Index = 0;
			this.ID_MENUITEM_TREECTX_VISIBILITY.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																											this.ID_MENUITEM_TREECTX_VISIBILITY_ON,
																											this.ID_MENUITEM_TREECTX_VISIBILITY_OFF,
																											this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED,
																											this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN});
			this.ID_MENUITEM_TREECTX_VISIBILITY.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY.Shortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY.Text = resources.GetString("ID_MENUITEM_TREECTX_VISIBILITY.Text");
			this.ID_MENUITEM_TREECTX_VISIBILITY.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY.Visible")));
			this.ID_MENUITEM_TREECTX_VISIBILITY.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_VISIBILITY_Update);
			// 
			// ID_MENUITEM_TREECTX_VISIBILITY_ON
			// 
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_ON.Enabled")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Index = 0;
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_ON.Shortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_ON.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Text = resources.GetString("ID_MENUITEM_TREECTX_VISIBILITY_ON.Text");
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_ON.Visible")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_ON.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VISIBILITY_ON_Click);
			// 
			// ID_MENUITEM_TREECTX_VISIBILITY_OFF
			// 
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_OFF.Enabled")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Index = 1;
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_OFF.Shortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_OFF.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Text = resources.GetString("ID_MENUITEM_TREECTX_VISIBILITY_OFF.Text");
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_OFF.Visible")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_OFF.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VISIBILITY_OFF_Click);
			// 
			// ID_MENUITEM_TREECTX_VISIBILITY_THAWED
			// 
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Enabled")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Index = 2;
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Shortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_THAWED.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Text = resources.GetString("ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Text");
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Visible")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VISIBILITY_THAWED_Click);
			// 
			// ID_MENUITEM_TREECTX_VISIBILITY_FROZEN
			// 
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Enabled")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Index = 3;
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Shortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Text = resources.GetString("ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Text");
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Visible")));
			this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VISIBILITY_FROZEN_Click);
			// 
			// ID_MENUITEM_TREECTX_LOCK
			// 
			this.ID_MENUITEM_TREECTX_LOCK.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK.Enabled")));
			this.ID_MENUITEM_TREECTX_LOCK.Index = 1;
			this.ID_MENUITEM_TREECTX_LOCK.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																									 this.ID_MENUITEM_TREECTX_LOCK_LOCK,
																									 this.ID_MENUITEM_TREECTX_LOCK_UNLOCK});
			this.ID_MENUITEM_TREECTX_LOCK.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK.Shortcut")));
			this.ID_MENUITEM_TREECTX_LOCK.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_LOCK.Text = resources.GetString("ID_MENUITEM_TREECTX_LOCK.Text");
			this.ID_MENUITEM_TREECTX_LOCK.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK.Visible")));
			this.ID_MENUITEM_TREECTX_LOCK.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_LOCK_Update);
			// 
			// ID_MENUITEM_TREECTX_LOCK_LOCK
			// 
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_LOCK.Enabled")));
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Index = 0;
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_LOCK.Shortcut")));
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_LOCK.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Text = resources.GetString("ID_MENUITEM_TREECTX_LOCK_LOCK.Text");
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_LOCK.Visible")));
			this.ID_MENUITEM_TREECTX_LOCK_LOCK.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_LOCK_LOCK_Click);
			// 
			// ID_MENUITEM_TREECTX_LOCK_UNLOCK
			// 
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_UNLOCK.Enabled")));
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Index = 1;
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_UNLOCK.Shortcut")));
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_UNLOCK.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Text = resources.GetString("ID_MENUITEM_TREECTX_LOCK_UNLOCK.Text");
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_LOCK_UNLOCK.Visible")));
			this.ID_MENUITEM_TREECTX_LOCK_UNLOCK.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_LOCK_UNLOCK_Click);
			// 
			// ID_MENUITEM_TREECTX_VIEWPORT
			// 
			this.ID_MENUITEM_TREECTX_VIEWPORT.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT.Enabled")));
			this.ID_MENUITEM_TREECTX_VIEWPORT.Index = 2;
			this.ID_MENUITEM_TREECTX_VIEWPORT.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																										 this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE,
																										 this.ID_MENUITEM_TREECTX_VIEWPORT_THAW});
			this.ID_MENUITEM_TREECTX_VIEWPORT.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT.Shortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT.Text = resources.GetString("ID_MENUITEM_TREECTX_VIEWPORT.Text");
			this.ID_MENUITEM_TREECTX_VIEWPORT.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT.Visible")));
			this.ID_MENUITEM_TREECTX_VIEWPORT.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_VIEWPORT_Update);
			// 
			// ID_MENUITEM_TREECTX_VIEWPORT_FREEZE
			// 
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Enabled")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Index = 0;
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Shortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Text = resources.GetString("ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Text");
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Visible")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VIEWPORT_FREEZE_Click);
			// 
			// ID_MENUITEM_TREECTX_VIEWPORT_THAW
			// 
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_THAW.Enabled")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Index = 1;
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_THAW.Shortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_THAW.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Text = resources.GetString("ID_MENUITEM_TREECTX_VIEWPORT_THAW.Text");
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_VIEWPORT_THAW.Visible")));
			this.ID_MENUITEM_TREECTX_VIEWPORT_THAW.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_VIEWPORT_THAW_Click);
			// 
			// ID_MENUITEM_TREECTX_ISOLATEGROUP
			// 
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP.Enabled")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Index = 3;
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																											 this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS,
																											 this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY});
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP.Shortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Text = resources.GetString("ID_MENUITEM_TREECTX_ISOLATEGROUP.Text");
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP.Visible")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_ISOLATEGROUP_Update);
			// 
			// ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS
			// 
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Enabled")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Index = 0;
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Shortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Text = resources.GetString("ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Text");
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Visible")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS_Click);
			// 
			// ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY
			// 
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Enabled")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Index = 1;
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Shortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Text = resources.GetString("ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Text");
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Visible")));
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY_Click);
			this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY_Update);
			// 
			// menuItem13
			// 
			this.menuItem13.Enabled = ((bool)(resources.GetObject("menuItem13.Enabled")));
			this.menuItem13.Index = 4;
			this.menuItem13.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem13.Shortcut")));
			this.menuItem13.ShowShortcut = ((bool)(resources.GetObject("menuItem13.ShowShortcut")));
			this.menuItem13.Text = resources.GetString("menuItem13.Text");
			this.menuItem13.Visible = ((bool)(resources.GetObject("menuItem13.Visible")));
			// 
			// ID_MENUITEM_TREECTX_NEWFILTER
			// 
			this.ID_MENUITEM_TREECTX_NEWFILTER.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWFILTER.Enabled")));
			this.ID_MENUITEM_TREECTX_NEWFILTER.Index = 5;
			this.ID_MENUITEM_TREECTX_NEWFILTER.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_NEWFILTER.Shortcut")));
			this.ID_MENUITEM_TREECTX_NEWFILTER.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWFILTER.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_NEWFILTER.Text = resources.GetString("ID_MENUITEM_TREECTX_NEWFILTER.Text");
			this.ID_MENUITEM_TREECTX_NEWFILTER.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWFILTER.Visible")));
			this.ID_MENUITEM_TREECTX_NEWFILTER.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_NEWFILTER_Click);
			this.ID_MENUITEM_TREECTX_NEWFILTER.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_NEWFILTER_Update);
			// 
			// ID_MENUITEM_TREECTX_NEWGROUP
			// 
			this.ID_MENUITEM_TREECTX_NEWGROUP.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWGROUP.Enabled")));
			this.ID_MENUITEM_TREECTX_NEWGROUP.Index = 6;
			this.ID_MENUITEM_TREECTX_NEWGROUP.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_NEWGROUP.Shortcut")));
			this.ID_MENUITEM_TREECTX_NEWGROUP.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWGROUP.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_NEWGROUP.Text = resources.GetString("ID_MENUITEM_TREECTX_NEWGROUP.Text");
			this.ID_MENUITEM_TREECTX_NEWGROUP.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_NEWGROUP.Visible")));
			this.ID_MENUITEM_TREECTX_NEWGROUP.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_NEWGROUP_Click);
			this.ID_MENUITEM_TREECTX_NEWGROUP.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_NEWGROUP_Update);
			// 
			// ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP
			// 
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Enabled")));
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Index = 7;
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Shortcut")));
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Text = resources.GetString("ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Text");
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Visible")));
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP_Click);
			this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP_Update);
			// 
			// menuItem11
			// 
			this.menuItem11.Enabled = ((bool)(resources.GetObject("menuItem11.Enabled")));
			this.menuItem11.Index = 8;
			this.menuItem11.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem11.Shortcut")));
			this.menuItem11.ShowShortcut = ((bool)(resources.GetObject("menuItem11.ShowShortcut")));
			this.menuItem11.Text = resources.GetString("menuItem11.Text");
			this.menuItem11.Visible = ((bool)(resources.GetObject("menuItem11.Visible")));
			// 
			// ID_MENUITEM_TREECTX_RENAME
			// 
			this.ID_MENUITEM_TREECTX_RENAME.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_RENAME.Enabled")));
			this.ID_MENUITEM_TREECTX_RENAME.Index = 9;
			this.ID_MENUITEM_TREECTX_RENAME.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_RENAME.Shortcut")));
			this.ID_MENUITEM_TREECTX_RENAME.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_RENAME.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_RENAME.Text = resources.GetString("ID_MENUITEM_TREECTX_RENAME.Text");
			this.ID_MENUITEM_TREECTX_RENAME.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_RENAME.Visible")));
			this.ID_MENUITEM_TREECTX_RENAME.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_RENAME_Click);
			this.ID_MENUITEM_TREECTX_RENAME.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_RENAME_Update);
			// 
			// ID_MENUITEM_TREECTX_DELETE
			// 
			this.ID_MENUITEM_TREECTX_DELETE.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_DELETE.Enabled")));
			this.ID_MENUITEM_TREECTX_DELETE.Index = 10;
			this.ID_MENUITEM_TREECTX_DELETE.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_DELETE.Shortcut")));
			this.ID_MENUITEM_TREECTX_DELETE.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_DELETE.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_DELETE.Text = resources.GetString("ID_MENUITEM_TREECTX_DELETE.Text");
			this.ID_MENUITEM_TREECTX_DELETE.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_DELETE.Visible")));
			this.ID_MENUITEM_TREECTX_DELETE.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_DELETE_Click);
			this.ID_MENUITEM_TREECTX_DELETE.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_DELETE_Update);
			// 
			// menuItem12
			// 
			this.menuItem12.Enabled = ((bool)(resources.GetObject("menuItem12.Enabled")));
			this.menuItem12.Index = 11;
			this.menuItem12.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem12.Shortcut")));
			this.menuItem12.ShowShortcut = ((bool)(resources.GetObject("menuItem12.ShowShortcut")));
			this.menuItem12.Text = resources.GetString("menuItem12.Text");
			this.menuItem12.Visible = ((bool)(resources.GetObject("menuItem12.Visible")));
			// 
			// ID_MENUITEM_TREECTX_PROPERTIES
			// 
			this.ID_MENUITEM_TREECTX_PROPERTIES.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_PROPERTIES.Enabled")));
			this.ID_MENUITEM_TREECTX_PROPERTIES.Index = 12;
			this.ID_MENUITEM_TREECTX_PROPERTIES.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_PROPERTIES.Shortcut")));
			this.ID_MENUITEM_TREECTX_PROPERTIES.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_PROPERTIES.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_PROPERTIES.Text = resources.GetString("ID_MENUITEM_TREECTX_PROPERTIES.Text");
			this.ID_MENUITEM_TREECTX_PROPERTIES.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_PROPERTIES.Visible")));
			this.ID_MENUITEM_TREECTX_PROPERTIES.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_PROPERTIES_Click);
			this.ID_MENUITEM_TREECTX_PROPERTIES.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_PROPERTIES_Update);
			// 
			// ID_MENUITEM_TREECTX_SELECTLAYERS
			// 
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS.Enabled")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Index = 13;
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																											 this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD,
																											 this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE});
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS.Shortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Text = resources.GetString("ID_MENUITEM_TREECTX_SELECTLAYERS.Text");
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS.Visible")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_MENUITEM_TREECTX_SELECTLAYERS_Update);
			// 
			// ID_MENUITEM_TREECTX_SELECTLAYERS_ADD
			// 
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Enabled")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Index = 0;
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Shortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Text = resources.GetString("ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Text");
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Visible")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_SELECTLAYERS_ADD_Click);
			// 
			// ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE
			// 
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Enabled = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Enabled")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Index = 1;
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Shortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.ShowShortcut = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.ShowShortcut")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Text = resources.GetString("ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Text");
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Visible = ((bool)(resources.GetObject("ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Visible")));
			this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE.Click += new System.EventHandler(this.ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Enabled = ((bool)(resources.GetObject("menuItem10.Enabled")));
			this.menuItem10.Index = -1;
			this.menuItem10.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("menuItem10.Shortcut")));
			this.menuItem10.ShowShortcut = ((bool)(resources.GetObject("menuItem10.ShowShortcut")));
			this.menuItem10.Text = resources.GetString("menuItem10.Text");
			this.menuItem10.Visible = ((bool)(resources.GetObject("menuItem10.Visible")));
			// 
			// statusBar_
			// 
			this.statusBar_.AccessibleDescription = resources.GetString("statusBar_.AccessibleDescription");
			this.statusBar_.AccessibleName = resources.GetString("statusBar_.AccessibleName");
			this.statusBar_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("statusBar_.Anchor")));
			this.statusBar_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("statusBar_.BackgroundImage")));
			this.statusBar_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("statusBar_.Dock")));
			this.statusBar_.Enabled = ((bool)(resources.GetObject("statusBar_.Enabled")));
			this.statusBar_.Font = ((System.Drawing.Font)(resources.GetObject("statusBar_.Font")));
			this.statusBar_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("statusBar_.ImeMode")));
			this.statusBar_.Location = ((System.Drawing.Point)(resources.GetObject("statusBar_.Location")));
			this.statusBar_.Name = "statusBar_";
			this.statusBar_.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																						  this.statusBarPanelCurrent_});
			this.statusBar_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("statusBar_.RightToLeft")));
			this.statusBar_.ShowPanels = true;
			this.statusBar_.Size = ((System.Drawing.Size)(resources.GetObject("statusBar_.Size")));
			this.statusBar_.SizingGrip = false;
			this.statusBar_.TabIndex = ((int)(resources.GetObject("statusBar_.TabIndex")));
			this.statusBar_.Text = resources.GetString("statusBar_.Text");
			this.statusBar_.Visible = ((bool)(resources.GetObject("statusBar_.Visible")));
			// 
			// statusBarPanelCurrent_
			// 
			this.statusBarPanelCurrent_.Alignment = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("statusBarPanelCurrent_.Alignment")));
			this.statusBarPanelCurrent_.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarPanelCurrent_.Icon = ((System.Drawing.Icon)(resources.GetObject("statusBarPanelCurrent_.Icon")));
			this.statusBarPanelCurrent_.MinWidth = ((int)(resources.GetObject("statusBarPanelCurrent_.MinWidth")));
			this.statusBarPanelCurrent_.Text = resources.GetString("statusBarPanelCurrent_.Text");
			this.statusBarPanelCurrent_.ToolTipText = resources.GetString("statusBarPanelCurrent_.ToolTipText");
			this.statusBarPanelCurrent_.Width = ((int)(resources.GetObject("statusBarPanelCurrent_.Width")));
			// 
			// btnOK_
			// 
			this.btnOK_.AccessibleDescription = resources.GetString("btnOK_.AccessibleDescription");
			this.btnOK_.AccessibleName = resources.GetString("btnOK_.AccessibleName");
			this.btnOK_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnOK_.Anchor")));
			this.btnOK_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnOK_.BackgroundImage")));
			this.btnOK_.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnOK_.Dock")));
			this.btnOK_.Enabled = ((bool)(resources.GetObject("btnOK_.Enabled")));
			this.btnOK_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnOK_.FlatStyle")));
			this.btnOK_.Font = ((System.Drawing.Font)(resources.GetObject("btnOK_.Font")));
			this.btnOK_.Image = ((System.Drawing.Image)(resources.GetObject("btnOK_.Image")));
			this.btnOK_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnOK_.ImageAlign")));
			this.btnOK_.ImageIndex = ((int)(resources.GetObject("btnOK_.ImageIndex")));
			this.btnOK_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnOK_.ImeMode")));
			this.btnOK_.Location = ((System.Drawing.Point)(resources.GetObject("btnOK_.Location")));
			this.btnOK_.Name = "btnOK_";
			this.btnOK_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnOK_.RightToLeft")));
			this.btnOK_.Size = ((System.Drawing.Size)(resources.GetObject("btnOK_.Size")));
			this.btnOK_.TabIndex = ((int)(resources.GetObject("btnOK_.TabIndex")));
			this.btnOK_.Text = resources.GetString("btnOK_.Text");
			this.btnOK_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnOK_.TextAlign")));
			this.btnOK_.Visible = ((bool)(resources.GetObject("btnOK_.Visible")));
			this.btnOK_.Click += new System.EventHandler(this.btnOK__Click);
			// 
			// btnCancel_
			// 
			this.btnCancel_.AccessibleDescription = resources.GetString("btnCancel_.AccessibleDescription");
			this.btnCancel_.AccessibleName = resources.GetString("btnCancel_.AccessibleName");
			this.btnCancel_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnCancel_.Anchor")));
			this.btnCancel_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel_.BackgroundImage")));
			this.btnCancel_.CausesValidation = false;
			this.btnCancel_.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnCancel_.Dock")));
			this.btnCancel_.Enabled = ((bool)(resources.GetObject("btnCancel_.Enabled")));
			this.btnCancel_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnCancel_.FlatStyle")));
			this.btnCancel_.Font = ((System.Drawing.Font)(resources.GetObject("btnCancel_.Font")));
			this.btnCancel_.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel_.Image")));
			this.btnCancel_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnCancel_.ImageAlign")));
			this.btnCancel_.ImageIndex = ((int)(resources.GetObject("btnCancel_.ImageIndex")));
			this.btnCancel_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnCancel_.ImeMode")));
			this.btnCancel_.Location = ((System.Drawing.Point)(resources.GetObject("btnCancel_.Location")));
			this.btnCancel_.Name = "btnCancel_";
			this.btnCancel_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnCancel_.RightToLeft")));
			this.btnCancel_.Size = ((System.Drawing.Size)(resources.GetObject("btnCancel_.Size")));
			this.btnCancel_.TabIndex = ((int)(resources.GetObject("btnCancel_.TabIndex")));
			this.btnCancel_.Text = resources.GetString("btnCancel_.Text");
			this.btnCancel_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnCancel_.TextAlign")));
			this.btnCancel_.Visible = ((bool)(resources.GetObject("btnCancel_.Visible")));
			// 
			// btnApply_
			// 
			this.btnApply_.AccessibleDescription = resources.GetString("btnApply_.AccessibleDescription");
			this.btnApply_.AccessibleName = resources.GetString("btnApply_.AccessibleName");
			this.btnApply_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnApply_.Anchor")));
			this.btnApply_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnApply_.BackgroundImage")));
			this.btnApply_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnApply_.Dock")));
			this.btnApply_.Enabled = ((bool)(resources.GetObject("btnApply_.Enabled")));
			this.btnApply_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnApply_.FlatStyle")));
			this.btnApply_.Font = ((System.Drawing.Font)(resources.GetObject("btnApply_.Font")));
			this.btnApply_.Image = ((System.Drawing.Image)(resources.GetObject("btnApply_.Image")));
			this.btnApply_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnApply_.ImageAlign")));
			this.btnApply_.ImageIndex = ((int)(resources.GetObject("btnApply_.ImageIndex")));
			this.btnApply_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnApply_.ImeMode")));
			this.btnApply_.Location = ((System.Drawing.Point)(resources.GetObject("btnApply_.Location")));
			this.btnApply_.Name = "btnApply_";
			this.btnApply_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnApply_.RightToLeft")));
			this.btnApply_.Size = ((System.Drawing.Size)(resources.GetObject("btnApply_.Size")));
			this.btnApply_.TabIndex = ((int)(resources.GetObject("btnApply_.TabIndex")));
			this.btnApply_.Text = resources.GetString("btnApply_.Text");
			this.btnApply_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnApply_.TextAlign")));
			this.btnApply_.Visible = ((bool)(resources.GetObject("btnApply_.Visible")));
			this.btnApply_.Click += new System.EventHandler(this.btnApply__Click);
			// 
			// tbTree_
			// 
			this.tbTree_.AccessibleDescription = resources.GetString("tbTree_.AccessibleDescription");
			this.tbTree_.AccessibleName = resources.GetString("tbTree_.AccessibleName");
			this.tbTree_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tbTree_.Anchor")));
			this.tbTree_.Appearance = ((System.Windows.Forms.ToolBarAppearance)(resources.GetObject("tbTree_.Appearance")));
			this.tbTree_.AutoSize = ((bool)(resources.GetObject("tbTree_.AutoSize")));
			this.tbTree_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbTree_.BackgroundImage")));
			this.tbTree_.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																					   this.tbbtnNewFilter_,
																					   this.tbbtnNewGroup_,
																					   this.separator1_,
																					   this.tbbtnLayerStates_});
			this.tbTree_.ButtonSize = ((System.Drawing.Size)(resources.GetObject("tbTree_.ButtonSize")));
			this.tbTree_.Divider = false;
			this.tbTree_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tbTree_.Dock")));
			this.tbTree_.DropDownArrows = ((bool)(resources.GetObject("tbTree_.DropDownArrows")));
			this.tbTree_.Enabled = ((bool)(resources.GetObject("tbTree_.Enabled")));
			this.tbTree_.Font = ((System.Drawing.Font)(resources.GetObject("tbTree_.Font")));
			this.tbTree_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tbTree_.ImeMode")));
			this.tbTree_.Location = ((System.Drawing.Point)(resources.GetObject("tbTree_.Location")));
			this.tbTree_.Name = "tbTree_";
			this.tbTree_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tbTree_.RightToLeft")));
			this.tbTree_.ShowToolTips = ((bool)(resources.GetObject("tbTree_.ShowToolTips")));
			this.tbTree_.Size = ((System.Drawing.Size)(resources.GetObject("tbTree_.Size")));
			this.tbTree_.TabIndex = ((int)(resources.GetObject("tbTree_.TabIndex")));
			this.tbTree_.TextAlign = ((System.Windows.Forms.ToolBarTextAlign)(resources.GetObject("tbTree_.TextAlign")));
			this.tbTree_.Visible = ((bool)(resources.GetObject("tbTree_.Visible")));
			this.tbTree_.Wrappable = ((bool)(resources.GetObject("tbTree_.Wrappable")));
			this.tbTree_.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.OnToolbarButtonClick);
			// 
			// tbbtnNewFilter_
			// 
			this.tbbtnNewFilter_.Enabled = ((bool)(resources.GetObject("tbbtnNewFilter_.Enabled")));
			this.tbbtnNewFilter_.ImageIndex = ((int)(resources.GetObject("tbbtnNewFilter_.ImageIndex")));
			this.tbbtnNewFilter_.Tag = this.ID_MENUITEM_TREECTX_NEWFILTER;
			this.tbbtnNewFilter_.Text = resources.GetString("tbbtnNewFilter_.Text");
			this.tbbtnNewFilter_.ToolTipText = resources.GetString("tbbtnNewFilter_.ToolTipText");
			this.tbbtnNewFilter_.Visible = ((bool)(resources.GetObject("tbbtnNewFilter_.Visible")));
			// 
			// tbbtnNewGroup_
			// 
			this.tbbtnNewGroup_.Enabled = ((bool)(resources.GetObject("tbbtnNewGroup_.Enabled")));
			this.tbbtnNewGroup_.ImageIndex = ((int)(resources.GetObject("tbbtnNewGroup_.ImageIndex")));
			this.tbbtnNewGroup_.Tag = this.ID_MENUITEM_TREECTX_NEWGROUP;
			this.tbbtnNewGroup_.Text = resources.GetString("tbbtnNewGroup_.Text");
			this.tbbtnNewGroup_.ToolTipText = resources.GetString("tbbtnNewGroup_.ToolTipText");
			this.tbbtnNewGroup_.Visible = ((bool)(resources.GetObject("tbbtnNewGroup_.Visible")));
			// 
			// separator1_
			// 
			this.separator1_.Enabled = ((bool)(resources.GetObject("separator1_.Enabled")));
			this.separator1_.ImageIndex = ((int)(resources.GetObject("separator1_.ImageIndex")));
			this.separator1_.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			this.separator1_.Text = resources.GetString("separator1_.Text");
			this.separator1_.ToolTipText = resources.GetString("separator1_.ToolTipText");
			this.separator1_.Visible = ((bool)(resources.GetObject("separator1_.Visible")));
			// 
			// tbbtnLayerStates_
			// 
			this.tbbtnLayerStates_.Enabled = ((bool)(resources.GetObject("tbbtnLayerStates_.Enabled")));
			this.tbbtnLayerStates_.ImageIndex = ((int)(resources.GetObject("tbbtnLayerStates_.ImageIndex")));
			this.tbbtnLayerStates_.Tag = this.ID_MENUITEM_LISTCTX_RESTORELAYERSTATE;
			this.tbbtnLayerStates_.Text = resources.GetString("tbbtnLayerStates_.Text");
			this.tbbtnLayerStates_.ToolTipText = resources.GetString("tbbtnLayerStates_.ToolTipText");
			this.tbbtnLayerStates_.Visible = ((bool)(resources.GetObject("tbbtnLayerStates_.Visible")));
			// 
			// tbList_
			// 
			this.tbList_.AccessibleDescription = resources.GetString("tbList_.AccessibleDescription");
			this.tbList_.AccessibleName = resources.GetString("tbList_.AccessibleName");
			this.tbList_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("tbList_.Anchor")));
			this.tbList_.Appearance = ((System.Windows.Forms.ToolBarAppearance)(resources.GetObject("tbList_.Appearance")));
			this.tbList_.AutoSize = ((bool)(resources.GetObject("tbList_.AutoSize")));
			this.tbList_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbList_.BackgroundImage")));
			this.tbList_.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																					   this.tbbtnNewLayer_,
																					   this.tbbtnDeleteLayer_,
																					   this.tbbtnCurrentLayer_});
			this.tbList_.ButtonSize = ((System.Drawing.Size)(resources.GetObject("tbList_.ButtonSize")));
			this.tbList_.Divider = false;
			this.tbList_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("tbList_.Dock")));
			this.tbList_.DropDownArrows = ((bool)(resources.GetObject("tbList_.DropDownArrows")));
			this.tbList_.Enabled = ((bool)(resources.GetObject("tbList_.Enabled")));
			this.tbList_.Font = ((System.Drawing.Font)(resources.GetObject("tbList_.Font")));
			this.tbList_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("tbList_.ImeMode")));
			this.tbList_.Location = ((System.Drawing.Point)(resources.GetObject("tbList_.Location")));
			this.tbList_.Name = "tbList_";
			this.tbList_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("tbList_.RightToLeft")));
			this.tbList_.ShowToolTips = ((bool)(resources.GetObject("tbList_.ShowToolTips")));
			this.tbList_.Size = ((System.Drawing.Size)(resources.GetObject("tbList_.Size")));
			this.tbList_.TabIndex = ((int)(resources.GetObject("tbList_.TabIndex")));
			this.tbList_.TextAlign = ((System.Windows.Forms.ToolBarTextAlign)(resources.GetObject("tbList_.TextAlign")));
			this.tbList_.Visible = ((bool)(resources.GetObject("tbList_.Visible")));
			this.tbList_.Wrappable = ((bool)(resources.GetObject("tbList_.Wrappable")));
			this.tbList_.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.OnToolbarButtonClick);
			// 
			// tbbtnNewLayer_
			// 
			this.tbbtnNewLayer_.Enabled = ((bool)(resources.GetObject("tbbtnNewLayer_.Enabled")));
			this.tbbtnNewLayer_.ImageIndex = ((int)(resources.GetObject("tbbtnNewLayer_.ImageIndex")));
			this.tbbtnNewLayer_.Tag = this.ID_MENUITEM_LISTCTX_NEWLAYER;
			this.tbbtnNewLayer_.Text = resources.GetString("tbbtnNewLayer_.Text");
			this.tbbtnNewLayer_.ToolTipText = resources.GetString("tbbtnNewLayer_.ToolTipText");
			this.tbbtnNewLayer_.Visible = ((bool)(resources.GetObject("tbbtnNewLayer_.Visible")));
			// 
			// tbbtnDeleteLayer_
			// 
			this.tbbtnDeleteLayer_.Enabled = ((bool)(resources.GetObject("tbbtnDeleteLayer_.Enabled")));
			this.tbbtnDeleteLayer_.ImageIndex = ((int)(resources.GetObject("tbbtnDeleteLayer_.ImageIndex")));
			this.tbbtnDeleteLayer_.Tag = this.ID_MENUITEM_LISTCTX_DELETELAYER;
			this.tbbtnDeleteLayer_.Text = resources.GetString("tbbtnDeleteLayer_.Text");
			this.tbbtnDeleteLayer_.ToolTipText = resources.GetString("tbbtnDeleteLayer_.ToolTipText");
			this.tbbtnDeleteLayer_.Visible = ((bool)(resources.GetObject("tbbtnDeleteLayer_.Visible")));
			// 
			// tbbtnCurrentLayer_
			// 
			this.tbbtnCurrentLayer_.Enabled = ((bool)(resources.GetObject("tbbtnCurrentLayer_.Enabled")));
			this.tbbtnCurrentLayer_.ImageIndex = ((int)(resources.GetObject("tbbtnCurrentLayer_.ImageIndex")));
			this.tbbtnCurrentLayer_.Tag = this.ID_MENUITEM_LISTCTX_MAKECURRENT;
			this.tbbtnCurrentLayer_.Text = resources.GetString("tbbtnCurrentLayer_.Text");
			this.tbbtnCurrentLayer_.ToolTipText = resources.GetString("tbbtnCurrentLayer_.ToolTipText");
			this.tbbtnCurrentLayer_.Visible = ((bool)(resources.GetObject("tbbtnCurrentLayer_.Visible")));
			// 
			// imageList1_
			// 
			this.imageList1_.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
			this.imageList1_.ImageSize = ((System.Drawing.Size)(resources.GetObject("imageList1_.ImageSize")));
			this.imageList1_.TransparentColor = System.Drawing.Color.Fuchsia;
			// 
			// statusBarOverall_
			// 
			this.statusBarOverall_.AccessibleDescription = resources.GetString("statusBarOverall_.AccessibleDescription");
			this.statusBarOverall_.AccessibleName = resources.GetString("statusBarOverall_.AccessibleName");
			this.statusBarOverall_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("statusBarOverall_.Anchor")));
			this.statusBarOverall_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("statusBarOverall_.BackgroundImage")));
			this.statusBarOverall_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("statusBarOverall_.Dock")));
			this.statusBarOverall_.Enabled = ((bool)(resources.GetObject("statusBarOverall_.Enabled")));
			this.statusBarOverall_.Font = ((System.Drawing.Font)(resources.GetObject("statusBarOverall_.Font")));
			this.statusBarOverall_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("statusBarOverall_.ImeMode")));
			this.statusBarOverall_.Location = ((System.Drawing.Point)(resources.GetObject("statusBarOverall_.Location")));
			this.statusBarOverall_.Name = "statusBarOverall_";
			this.statusBarOverall_.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																								 this.statusBarPanelOverall_});
			this.statusBarOverall_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("statusBarOverall_.RightToLeft")));
			this.statusBarOverall_.ShowPanels = true;
			this.statusBarOverall_.Size = ((System.Drawing.Size)(resources.GetObject("statusBarOverall_.Size")));
			this.statusBarOverall_.SizingGrip = false;
			this.statusBarOverall_.TabIndex = ((int)(resources.GetObject("statusBarOverall_.TabIndex")));
			this.statusBarOverall_.Text = resources.GetString("statusBarOverall_.Text");
			this.statusBarOverall_.Visible = ((bool)(resources.GetObject("statusBarOverall_.Visible")));
			// 
			// statusBarPanelOverall_
			// 
			this.statusBarPanelOverall_.Alignment = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("statusBarPanelOverall_.Alignment")));
			this.statusBarPanelOverall_.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarPanelOverall_.Icon = ((System.Drawing.Icon)(resources.GetObject("statusBarPanelOverall_.Icon")));
			this.statusBarPanelOverall_.MinWidth = ((int)(resources.GetObject("statusBarPanelOverall_.MinWidth")));
			this.statusBarPanelOverall_.Text = resources.GetString("statusBarPanelOverall_.Text");
			this.statusBarPanelOverall_.ToolTipText = resources.GetString("statusBarPanelOverall_.ToolTipText");
			this.statusBarPanelOverall_.Width = ((int)(resources.GetObject("statusBarPanelOverall_.Width")));
			// 
			// btnHelp_
			// 
			this.btnHelp_.AccessibleDescription = resources.GetString("btnHelp_.AccessibleDescription");
			this.btnHelp_.AccessibleName = resources.GetString("btnHelp_.AccessibleName");
			this.btnHelp_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnHelp_.Anchor")));
			this.btnHelp_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnHelp_.BackgroundImage")));
			this.btnHelp_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnHelp_.Dock")));
			this.btnHelp_.Enabled = ((bool)(resources.GetObject("btnHelp_.Enabled")));
			this.btnHelp_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("btnHelp_.FlatStyle")));
			this.btnHelp_.Font = ((System.Drawing.Font)(resources.GetObject("btnHelp_.Font")));
			this.btnHelp_.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp_.Image")));
			this.btnHelp_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnHelp_.ImageAlign")));
			this.btnHelp_.ImageIndex = ((int)(resources.GetObject("btnHelp_.ImageIndex")));
			this.btnHelp_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnHelp_.ImeMode")));
			this.btnHelp_.Location = ((System.Drawing.Point)(resources.GetObject("btnHelp_.Location")));
			this.btnHelp_.Name = "btnHelp_";
			this.btnHelp_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnHelp_.RightToLeft")));
			this.btnHelp_.Size = ((System.Drawing.Size)(resources.GetObject("btnHelp_.Size")));
			this.btnHelp_.TabIndex = ((int)(resources.GetObject("btnHelp_.TabIndex")));
			this.btnHelp_.Text = resources.GetString("btnHelp_.Text");
			this.btnHelp_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("btnHelp_.TextAlign")));
			this.btnHelp_.Visible = ((bool)(resources.GetObject("btnHelp_.Visible")));
			this.btnHelp_.Click += new System.EventHandler(this.btnHelp__Click);
			// 
			// checkBoxInvert_
			// 
			this.checkBoxInvert_.AccessibleDescription = resources.GetString("checkBoxInvert_.AccessibleDescription");
			this.checkBoxInvert_.AccessibleName = resources.GetString("checkBoxInvert_.AccessibleName");
			this.checkBoxInvert_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("checkBoxInvert_.Anchor")));
			this.checkBoxInvert_.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("checkBoxInvert_.Appearance")));
			this.checkBoxInvert_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("checkBoxInvert_.BackgroundImage")));
			this.checkBoxInvert_.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxInvert_.CheckAlign")));
			this.checkBoxInvert_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("checkBoxInvert_.Dock")));
			this.checkBoxInvert_.Enabled = ((bool)(resources.GetObject("checkBoxInvert_.Enabled")));
			this.checkBoxInvert_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("checkBoxInvert_.FlatStyle")));
			this.checkBoxInvert_.Font = ((System.Drawing.Font)(resources.GetObject("checkBoxInvert_.Font")));
			this.checkBoxInvert_.Image = ((System.Drawing.Image)(resources.GetObject("checkBoxInvert_.Image")));
			this.checkBoxInvert_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxInvert_.ImageAlign")));
			this.checkBoxInvert_.ImageIndex = ((int)(resources.GetObject("checkBoxInvert_.ImageIndex")));
			this.checkBoxInvert_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("checkBoxInvert_.ImeMode")));
			this.checkBoxInvert_.Location = ((System.Drawing.Point)(resources.GetObject("checkBoxInvert_.Location")));
			this.checkBoxInvert_.Name = "checkBoxInvert_";
			this.checkBoxInvert_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("checkBoxInvert_.RightToLeft")));
			this.checkBoxInvert_.Size = ((System.Drawing.Size)(resources.GetObject("checkBoxInvert_.Size")));
			this.checkBoxInvert_.TabIndex = ((int)(resources.GetObject("checkBoxInvert_.TabIndex")));
			this.checkBoxInvert_.Text = resources.GetString("checkBoxInvert_.Text");
			this.checkBoxInvert_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxInvert_.TextAlign")));
			this.checkBoxInvert_.Visible = ((bool)(resources.GetObject("checkBoxInvert_.Visible")));
			this.checkBoxInvert_.CheckedChanged += new System.EventHandler(this.checkBoxInvert__CheckedChanged);
			// 
			// checkBoxApplyToToolbars_
			// 
			this.checkBoxApplyToToolbars_.AccessibleDescription = resources.GetString("checkBoxApplyToToolbars_.AccessibleDescription");
			this.checkBoxApplyToToolbars_.AccessibleName = resources.GetString("checkBoxApplyToToolbars_.AccessibleName");
			this.checkBoxApplyToToolbars_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("checkBoxApplyToToolbars_.Anchor")));
			this.checkBoxApplyToToolbars_.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("checkBoxApplyToToolbars_.Appearance")));
			this.checkBoxApplyToToolbars_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("checkBoxApplyToToolbars_.BackgroundImage")));
			this.checkBoxApplyToToolbars_.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxApplyToToolbars_.CheckAlign")));
			this.checkBoxApplyToToolbars_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("checkBoxApplyToToolbars_.Dock")));
			this.checkBoxApplyToToolbars_.Enabled = ((bool)(resources.GetObject("checkBoxApplyToToolbars_.Enabled")));
			this.checkBoxApplyToToolbars_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("checkBoxApplyToToolbars_.FlatStyle")));
			this.checkBoxApplyToToolbars_.Font = ((System.Drawing.Font)(resources.GetObject("checkBoxApplyToToolbars_.Font")));
			this.checkBoxApplyToToolbars_.Image = ((System.Drawing.Image)(resources.GetObject("checkBoxApplyToToolbars_.Image")));
			this.checkBoxApplyToToolbars_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxApplyToToolbars_.ImageAlign")));
			this.checkBoxApplyToToolbars_.ImageIndex = ((int)(resources.GetObject("checkBoxApplyToToolbars_.ImageIndex")));
			this.checkBoxApplyToToolbars_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("checkBoxApplyToToolbars_.ImeMode")));
			this.checkBoxApplyToToolbars_.Location = ((System.Drawing.Point)(resources.GetObject("checkBoxApplyToToolbars_.Location")));
			this.checkBoxApplyToToolbars_.Name = "checkBoxApplyToToolbars_";
			this.checkBoxApplyToToolbars_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("checkBoxApplyToToolbars_.RightToLeft")));
			this.checkBoxApplyToToolbars_.Size = ((System.Drawing.Size)(resources.GetObject("checkBoxApplyToToolbars_.Size")));
			this.checkBoxApplyToToolbars_.TabIndex = ((int)(resources.GetObject("checkBoxApplyToToolbars_.TabIndex")));
			this.checkBoxApplyToToolbars_.Text = resources.GetString("checkBoxApplyToToolbars_.Text");
			this.checkBoxApplyToToolbars_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxApplyToToolbars_.TextAlign")));
			this.checkBoxApplyToToolbars_.Visible = ((bool)(resources.GetObject("checkBoxApplyToToolbars_.Visible")));
			this.checkBoxApplyToToolbars_.CheckedChanged += new System.EventHandler(this.checkBoxApplyToToolbars__CheckedChanged);
			// 
			// imageList2_
			// 
			this.imageList2_.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
			this.imageList2_.ImageSize = ((System.Drawing.Size)(resources.GetObject("imageList2_.ImageSize")));
			this.imageList2_.TransparentColor = System.Drawing.Color.Fuchsia;
			// 
			// cmGridHeader_
			// 
			this.cmGridHeader_.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS,
																						  this.ID_LISTHEADERCTX_MAXIMIZECOLUMN});
			this.cmGridHeader_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmGridHeader_.RightToLeft")));
			// 
			// ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS
			// 
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Enabled = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Enabled")));
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Index = 0;
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Shortcut")));
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.ShowShortcut = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.ShowShortcut")));
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Text = resources.GetString("ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Text");
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Visible = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Visible")));
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Click += new System.EventHandler(this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS_Click);
			this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS_Update);
			// 
			// ID_LISTHEADERCTX_MAXIMIZECOLUMN
			// 
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Enabled = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZECOLUMN.Enabled")));
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Index = 1;
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Shortcut = ((System.Windows.Forms.Shortcut)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZECOLUMN.Shortcut")));
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.ShowShortcut = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZECOLUMN.ShowShortcut")));
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Text = resources.GetString("ID_LISTHEADERCTX_MAXIMIZECOLUMN.Text");
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Visible = ((bool)(resources.GetObject("ID_LISTHEADERCTX_MAXIMIZECOLUMN.Visible")));
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Click += new System.EventHandler(this.ID_LISTHEADERCTX_MAXIMIZECOLUMN_Click);
			this.ID_LISTHEADERCTX_MAXIMIZECOLUMN.Update += new Autodesk.AutoCAD.LayerManager.UpdateUIHandler(this.ID_LISTHEADERCTX_MAXIMIZECOLUMN_Update);
			// 
			// checkBoxLayerUsage_
			// 
			this.checkBoxLayerUsage_.AccessibleDescription = resources.GetString("checkBoxLayerUsage_.AccessibleDescription");
			this.checkBoxLayerUsage_.AccessibleName = resources.GetString("checkBoxLayerUsage_.AccessibleName");
			this.checkBoxLayerUsage_.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("checkBoxLayerUsage_.Anchor")));
			this.checkBoxLayerUsage_.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("checkBoxLayerUsage_.Appearance")));
			this.checkBoxLayerUsage_.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("checkBoxLayerUsage_.BackgroundImage")));
			this.checkBoxLayerUsage_.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxLayerUsage_.CheckAlign")));
			this.checkBoxLayerUsage_.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("checkBoxLayerUsage_.Dock")));
			this.checkBoxLayerUsage_.Enabled = ((bool)(resources.GetObject("checkBoxLayerUsage_.Enabled")));
			this.checkBoxLayerUsage_.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("checkBoxLayerUsage_.FlatStyle")));
			this.checkBoxLayerUsage_.Font = ((System.Drawing.Font)(resources.GetObject("checkBoxLayerUsage_.Font")));
			this.checkBoxLayerUsage_.Image = ((System.Drawing.Image)(resources.GetObject("checkBoxLayerUsage_.Image")));
			this.checkBoxLayerUsage_.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxLayerUsage_.ImageAlign")));
			this.checkBoxLayerUsage_.ImageIndex = ((int)(resources.GetObject("checkBoxLayerUsage_.ImageIndex")));
			this.checkBoxLayerUsage_.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("checkBoxLayerUsage_.ImeMode")));
			this.checkBoxLayerUsage_.Location = ((System.Drawing.Point)(resources.GetObject("checkBoxLayerUsage_.Location")));
			this.checkBoxLayerUsage_.Name = "checkBoxLayerUsage_";
			this.checkBoxLayerUsage_.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("checkBoxLayerUsage_.RightToLeft")));
			this.checkBoxLayerUsage_.Size = ((System.Drawing.Size)(resources.GetObject("checkBoxLayerUsage_.Size")));
			this.checkBoxLayerUsage_.TabIndex = ((int)(resources.GetObject("checkBoxLayerUsage_.TabIndex")));
			this.checkBoxLayerUsage_.Text = resources.GetString("checkBoxLayerUsage_.Text");
			this.checkBoxLayerUsage_.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("checkBoxLayerUsage_.TextAlign")));
			this.checkBoxLayerUsage_.Visible = ((bool)(resources.GetObject("checkBoxLayerUsage_.Visible")));
			this.checkBoxLayerUsage_.CheckedChanged += new System.EventHandler(this.checkBoxLayerUsage__CheckedChanged);
			// 
			// MainForm
			// 
			this.AcceptButton = this.btnOK_;
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.btnCancel_;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.checkBoxLayerUsage_);
			this.Controls.Add(this.checkBoxApplyToToolbars_);
			this.Controls.Add(this.checkBoxInvert_);
			this.Controls.Add(this.statusBarOverall_);
			this.Controls.Add(this.tbList_);
			this.Controls.Add(this.btnOK_);
			this.Controls.Add(this.panel_);
			this.Controls.Add(this.btnCancel_);
			this.Controls.Add(this.btnApply_);
			this.Controls.Add(this.btnHelp_);
			this.Controls.Add(this.statusBar_);
			this.Controls.Add(this.tbTree_);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.HelpButton = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "MainForm";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.panel_.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridLayers_)).EndInit();
			this.panelFilter_.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelCurrent_)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanelOverall_)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Runs after every batch of messages, so toolbar enablement and both status texts always
		/// follow the latest selection and current layer without explicit refresh calls.
		/// </summary>
		private void Application_Idle(Object sender, EventArgs e)
		{
			// UpdateItem is called on each button of both toolbars so its state is recomputed
			// while the dialog is idle.
			foreach (ToolBarButton btn in tbList_.Buttons)
			{
				btn.UpdateItem();
			}
			foreach (ToolBarButton btn in tbTree_.Buttons)
			{
				btn.UpdateItem();
			}

			// Update statusbar items
			{
				// A null or empty description selects the shorter status format with the name
				// only. Otherwise the description is shown as a second argument.
				String layerDesc = (String)mgr_.CurrentLayer.Description;

				if (layerDesc == null || (layerDesc!= null && layerDesc.Length == 0))
				{
					statusBarPanelCurrent_.Text = String.Format(LocalResources.GetString(
						"CurrentLayerStatusText"), mgr_.CurrentLayer.Name);
				}
				else
				{
					statusBarPanelCurrent_.Text = String.Format(LocalResources.GetString(
						"CurrentLayerStatusTextWithDescription"), 
						mgr_.CurrentLayer.Name, layerDesc);
				}
			}
			{
				// Entries in the view before IndexOfFirstLayer are not layers, and -1 means the
				// view holds no layer rows. With Count 12 and first layer at 2 the count is 10;
				// with -1 it is 12 - 12 = 0.
				int firstLayer = mgr_.CurrentView.IndexOfFirstLayer;
				int numOfLayers = mgr_.CurrentView.Count -
					((firstLayer < 0) ? mgr_.CurrentView.Count : firstLayer);
				// The format receives the current filter's name, the number of all layers, and the
				// number of layer rows shown.
				statusBarPanelOverall_.Text = String.Format(
					LocalResources.GetString("OverallStatusText"),
					mgr_.CurrentFilterProxy.Name,
					mgr_.AllLayers.Count,
					numOfLayers);
			}
		}

		/// <summary>
		/// The tree is wired to the manager before mgr_.Initialize runs. The grid columns and tree
		/// nodes are built afterwards, since both read the initialized current view and filters.
		/// </summary>
		private void LoadConfiguration(Database db)
		{
			// Wire the column style with the right data source.
			tvFilters_.WireEvents(mgr_, imageList1_);
			mgr_.Initialize(db, false);

			// Initialize layer columns
			gridLayers_.InitializeColumns(mgr_, mgr_.CurrentView, imageList1_, false);

			tvFilters_.InitializeTree();
			// Unless the current layer filter setting is in use, the first top-level node (the
			// root filter) is selected.
			if (!LayerUtilities.UseCurrentLayerFilter)
			{
				tvFilters_.SelectedNode = tvFilters_.Nodes[0];
			}
			
			// Apply starts disabled. The change handlers are attached only after initialization,
			// so loading the data does not enable Apply; any later list change or current-layer
			// change does.
			btnApply_.Enabled = false;
			mgr_.CurrentView.ListChanged += 
				new System.ComponentModel.ListChangedEventHandler(this.CurrentView_ListChanged);
			mgr_.CurrentLayerChanged += new LayerViewManager.CurrentItemChangedHandler(
				this.mgr__CurrentLayerChanged);

			// Initialize UI controls
			checkBoxInvert_.Checked = mgr_.InvertFilter;
			checkBoxApplyToToolbars_.Checked = mgr_.ApplyToToolbar;

			// When usage display is on, checking the box lets its CheckedChanged handler generate
			// the usage data. Otherwise the data is generated directly, so the grid has usage data
			// in both cases.
			if (mgr_.ShowLayerUsage)
			{
				checkBoxLayerUsage_.Checked = mgr_.ShowLayerUsage;
			}
			else
			{
				mgr_.GenerateLayerUsageData();
			}
		}

		public LayerViewManager LayerViewManager
		{
			get
			{
				return mgr_;
			}
		}
		/// <summary>
		/// Disables the whole form during long operations. Re-enabling forces a grid layout, so the
		/// grid redraws after the work.
		/// </summary>
		private bool NativeEnabled
		{
			set
			{
				Enabled = value;
				if (value)
				{
					gridLayers_.PerformLayout();
				}
			}
		}

		/// <summary>
		/// Commits without closing: the grid selection is saved across the commit, graphics are
		/// flushed and the screen updated so the drawing shows the result, and Apply is disabled
		/// until the next change. The finally block restores the cursor and re-enables the form
		/// even if the commit throws.
		/// </summary>
		private void btnApply__Click(object sender, EventArgs e)
		{
			NativeEnabled=false;
			Cursor prevCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				gridLayers_.SaveSelection(true);
				mgr_.Commit(true);
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.TransactionManager.FlushGraphics();
				Autodesk.AutoCAD.ApplicationServices.Application.UpdateScreen();
				gridLayers_.RestoreSelection();
				btnApply_.Enabled = false;
			}
			finally
			{
				Cursor.Current = prevCursor;
				NativeEnabled=true;
			}
		}

		/// <summary>
		/// The button's DialogResult closes the modal dialog after this handler. The form is
		/// therefore left disabled, and commit(false) is the last action on mgr_.
		/// </summary>
		private void btnOK__Click(object sender, EventArgs e)
		{
			NativeEnabled = false;
			mgr_.Commit(false);
		}

		/// <summary>
		/// The designer stores the matching MenuItem in each button's Tag, so a toolbar click runs
		/// exactly the code of that menu item. The flag is cleared in finally even if the item's
		/// handler throws.
		/// </summary>
		private void OnToolbarButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			try 
			{
				toolBarClick_ = true;
				MenuItem mi = (MenuItem)e.Button.Tag;

				mi.PerformClick();
			}
			finally
			{
				toolBarClick_ = false;
			}
		}

		/// <summary>
		/// Returns OK without editing for groups and generated filters. It first tries the filter's
		/// own editor and, if that reports Error, falls back to a modal FilterEditor. On a commit
		/// the view is rebuilt and the tree node refreshed. The new-filter handler removes the
		/// filter when this returns Cancel.
		/// </summary>
		public DialogResult ShowFilterPropertiesDialog()
		{
			// Don't touch groups or dynamically generated filters.
			if (mgr_.CurrentFilter is LayerGroup || mgr_.CurrentFilter.DynamicallyGenerated)
			{
				return DialogResult.OK;
			}

			try
			{
				NativeEnabled=false;
				LayerFilter.DialogResult result = mgr_.CurrentFilter.ShowEditor();
				if (result == LayerFilter.DialogResult.Error)
				{
					FilterEditor dlg = new FilterEditor(mgr_, 
						mgr_.CurrentFilterProxy, imageList1_, cmGridHeader_);
					if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(
						this,dlg) == DialogResult.OK)
					{
						result = LayerFilter.DialogResult.Commit;
					}
					else
					{
						result = LayerFilter.DialogResult.Cancel;
					}
				}
				if (result == LayerFilter.DialogResult.Commit)
				{
					LayerFilterProxy filterProxy = mgr_.CurrentFilterProxy;
					// Recomputes the visible rows for the edited filter using the current
					// display-filters and invert settings.
					mgr_.CurrentView.SetCurrentView(filterProxy, 
						mgr_.DisplayFiltersInLayerList, mgr_.InvertFilter);
					RefreshFilterNode(filterProxy.RealFilter);
					return DialogResult.OK;
				}
				else
				{
					return DialogResult.Cancel;
				}
			}
			finally
			{
				NativeEnabled=true;
			}
		}

		/// <summary>
		/// Rebuilds one filter's tree node by removing it and adding it back through the manager,
		/// so a changed name takes its place in the sorted tree. Selection is read before removal
		/// and restored afterwards, as is expansion, which is read from the removed node. Throws
		/// when the filter's proxy has no tree node.
		/// </summary>
		public void RefreshFilterNode(LayerFilter filter)
		{
			LayerFilterProxy proxy = mgr_.MapFilterToProxy(filter);

			// Remember tree node state/selection
			TreeNode treeNode = proxy.TreeNode;
			if (treeNode == null)
			{
				throw new NullReferenceException();
			}
			bool isSelected = treeNode.IsSelected;

			// Remove the node from the tree and map.
			mgr_.RemoveNodeFromMap(treeNode);
			FilterTree typedTree = (FilterTree)treeNode.TreeView;
			if (treeNode.Parent != null)
			{
				typedTree.Remove(treeNode.Parent.Nodes, treeNode);
			}
			else
			{
				typedTree.Remove(typedTree.Nodes, treeNode);
			}
			
			// Add it back.  Must call 'MapFilterToProxy' again.
			proxy = mgr_.MapFilterToProxy(filter);

			// Note: We must pass the parent too. In this case the parent is
			// necessary because the name may have changed.
			LayerFilterProxy parentProxy = mgr_.MapFilterToProxy(filter.Parent);
			mgr_.AddExistingFilterProxy(parentProxy, proxy, true);

			// Reset state and selection
			if (isSelected)
			{
				proxy.TreeNode.TreeView.SelectedNode = proxy.TreeNode;
			}
			if (treeNode.IsExpanded)
			{
				proxy.TreeNode.Expand();
			}
		}

		/// <summary>
		/// Save selected rows, clear list, reload, and restore selection.
		/// </summary>
		public void RefreshLayerList()
		{
			gridLayers_.SaveSelection(true);
			mgr_.ReloadLayers();
			gridLayers_.RestoreSelection();
		}


		/// <summary>
		/// Apply's state is captured first so a cancelled creation leaves Apply as it was. The tree
		/// is shown so the new node is visible. Cancel removes CurrentFilterProxy, which is taken
		/// to be the filter just added, since the properties dialog edits the current filter.
		/// </summary>
		private void ID_MENUITEM_TREECTX_NEWFILTER_Click(object sender, EventArgs e)
		{
			bool enableApply = btnApply_.Enabled;
			RestoreTree();
			// Default to property filter.
			LayerFilterProxy newFilter = mgr_.MapFilterToProxy(new LayerFilter());

			// Make sure it's got a unique name.
			newFilter.Name = mgr_.GetNextUniqueFilterName(
				LocalResources.GetString("PropertiesFilter"));

			// A toolbar click adds the filter at the root (null parent); the context menu adds it
			// under the current filter.
			if (toolBarClick_)
			{
				// if invoked by toolbar button.
				mgr_.AddFilterProxy(null, newFilter);
			}
			else
			{
				mgr_.AddFilterProxy(mgr_.CurrentFilterProxy, newFilter);
			}
			if (ShowFilterPropertiesDialog() == DialogResult.Cancel)
			{
				mgr_.RemoveFilterProxy(mgr_.CurrentFilterProxy);
				btnApply_.Enabled = enableApply;
			}
		}
		/// <summary>
		/// From the toolbar a new filter goes to the root, so it is always allowed. From the menu
		/// it needs exactly one selected node whose filter accepts nested filters.
		/// </summary>
		private void ID_MENUITEM_TREECTX_NEWFILTER_Update(object sender, UpdateUIEventArgs e)
		{
			if (e.ToolbarUpdate)
			{
				e.Enabled = true;
			}
			else if (tvFilters_.SelectedNodes.Count == 1 &&
				((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter.AllowNested)
			{
					e.Enabled = true;
			}
			else
			{
				e.Enabled = false;
			}
		}
		/// <summary>
		/// Same placement rule as a new filter. Label editing then starts on the selected node, so
		/// the group can be named at once.
		/// </summary>
		private void ID_MENUITEM_TREECTX_NEWGROUP_Click(object sender, EventArgs e)
		{
			RestoreTree();
			LayerFilterProxy newFilter = mgr_.MapFilterToProxy(new LayerGroup());
			newFilter.Name = mgr_.GetNextUniqueFilterName(
				LocalResources.GetString("GroupFilter"));
			if (toolBarClick_)
			{
				mgr_.AddFilterProxy(null, newFilter);
			}
			else
			{
				mgr_.AddFilterProxy(mgr_.CurrentFilterProxy, newFilter);
			}
			tvFilters_.SelectedNode.BeginEdit();
		}
		/// <summary>
		/// The menu allows a new group only under a group or under a top-level filter (one with no
		/// parent), and only with exactly one node selected.
		/// </summary>
		private void ID_MENUITEM_TREECTX_NEWGROUP_Update(object sender, UpdateUIEventArgs e)
		{
			if (e.ToolbarUpdate)
			{
				e.Enabled = true;
			}
			else if (tvFilters_.SelectedNodes.Count == 1)
			{
				LayerFilterProxy proxy = 
					(LayerFilterProxy)tvFilters_.SelectedNode.Tag;
				if (proxy.RealFilter as LayerGroup != null ||
					proxy.RealFilter.Parent == null)
				{
					e.Enabled = true;
					return;
				}
				e.Enabled = false;
			}
			else
			{
				e.Enabled = false;
			}
		}

		private void ID_MENUITEM_TREECTX_RENAME_Click(object sender, EventArgs e)
		{
			tvFilters_.SelectedNode.BeginEdit();
		}
		private void ID_MENUITEM_TREECTX_RENAME_Update(object sender, UpdateUIEventArgs e)
		{
			if (tvFilters_.SelectedNodes.Count == 1 &&
				((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter.AllowRename)
			{
				e.Enabled = true;
			}
			else
			{
				e.Enabled = false;
			}
		}

		/// <summary>
		/// Selected nodes are copied to an array first because removing filters changes
		/// SelectedNodes. The Contains check skips nodes that have already left the tree together
		/// with a deleted parent.
		/// </summary>
		private void ID_MENUITEM_TREECTX_DELETE_Click(object sender, EventArgs e)
		{
			TreeNode[] nodes = new TreeNode[tvFilters_.SelectedNodes.Count];
			tvFilters_.SelectedNodes.CopyTo(nodes, 0);
			for (int i = 0; i < nodes.Length; ++i)
			{
				if (tvFilters_.Contains(nodes[i]))
				{
					LayerFilterProxy filterProxy = 
						(LayerFilterProxy)nodes[i].Tag;
						if (filterProxy.RealFilter.AllowDelete)
					{
						mgr_.RemoveFilterProxy(filterProxy);
						filterProxy.RealFilter.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Enabled as soon as any selected node's filter allows deletion. Protected filters among
		/// the selection are then skipped by the click handler.
		/// </summary>
		private void ID_MENUITEM_TREECTX_DELETE_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = false;
			foreach (TreeNode treeNode in tvFilters_.SelectedNodes)
			{
				LayerFilterProxy filterProxy = 
					(LayerFilterProxy)treeNode.Tag;
				if (filterProxy.RealFilter.AllowDelete)
				{
					e.Enabled = true;
					break;
				}
			}
		}

		private void ID_MENUITEM_TREECTX_PROPERTIES_Click(object sender, EventArgs e)
		{
			LayerFilterProxy filterProxy = 
				(LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			ShowFilterPropertiesDialog();
		}
		/// <summary>
		/// Hidden, not just disabled, for groups and generated filters. ShowFilterPropertiesDialog
		/// returns without editing for exactly these.
		/// </summary>
		private void ID_MENUITEM_TREECTX_PROPERTIES_Update(object sender, UpdateUIEventArgs e)
		{
			if (tvFilters_.SelectedNodes.Count == 1 &&
				!((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter.DynamicallyGenerated &&
				((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter as LayerGroup == null)
			{
				e.Visible = true;
				e.Enabled = true;
			}
			else
			{
				e.Enabled = false;
				e.Visible = false;
			}
		}

		/// <summary>
		/// Adding layers from drawing objects applies only to a single selected group, and not
		/// while the filter is inverted.
		/// </summary>
		private void ID_MENUITEM_TREECTX_SELECTLAYERS_Update(object sender, UpdateUIEventArgs e)
		{
			e.Visible = false;
			e.Enabled = false;
			if (tvFilters_.SelectedNodes.Count == 1 &&
				((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter as LayerGroup != null &&
				!mgr_.InvertFilter)
			{
				e.Visible = true;
				e.Enabled = true;
			}
		}
		/// <summary>
		/// Asks the drawing editor for a selection and, on OK, puts the layers of the picked
		/// entities into the current group. In replace mode every layer row is removed first. A
		/// layer already in the view is not added again, so two entities on one layer add it once.
		/// Invalidating the proxy and firing a reset refreshes the grid.
		/// </summary>
		private void AddOrReplaceLayers(bool replace, string prompt)
		{
			LayerFilterProxy lfp 
				= (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			Editor ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;

			PromptSelectionResult ents = ed.GetSelection();
			if (ents.Status == PromptStatus.OK)
			{
				// Remove the current layers if we are replacing.
				LayerView view;
				if (replace)
				{
					view = mgr_.CurrentView;
					// Removes from the last row down to the first layer row so indexes stay valid.
					// IndexOfFirstLayer is re-read on each pass because it becomes -1 once no
					// layer row is left.
					for (int idx = view.Count - 1; view.IndexOfFirstLayer >= 0 &&
						idx >= view.IndexOfFirstLayer; --idx)
					{
						view.RemoveLayer(mgr_.CurrentFilterProxy, 
							(LayerRecord)view[idx], false);
					}
				}
				Autodesk.AutoCAD.DatabaseServices.TransactionManager tr = 
					mgr_.CurrentDatabase.TransactionManager;
				foreach (ObjectId objId in ents.Value.GetObjectIds())
				{
					// Each entity is opened read-only through the database's transaction manager
					// and disposed by the using block after its layer id is read.
					using (Entity entity = (Entity)
						tr.GetObject(objId, OpenMode.ForRead))
					{
						LayerRecord lr = mgr_.MapLayerIdToLayerRecord(entity.LayerId);
						if (mgr_.CurrentView.IndexOf(lr) < 0)
						{
							mgr_.CurrentView.AddLayer(mgr_.CurrentFilterProxy,
								lr, false);
						}
					}
				}
				mgr_.CurrentFilterProxy.Invalidate();
				mgr_.CurrentView.FireReset();
			}
		}
		private void ID_MENUITEM_TREECTX_SELECTLAYERS_ADD_Click(object sender, EventArgs e)
		{
			AddOrReplaceLayers(false, LocalResources.GetString("SelectObjectsForAdd"));
		}

		private void ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE_Click(object sender, EventArgs e)
		{
			AddOrReplaceLayers(true, LocalResources.GetString("SelectObjectsForReplace"));
		}

		/// <summary>
		/// Replaces a property filter with a group holding the same layers. The group takes the ids
		/// of every layer row the current view shows at this moment, moves into the filter's place
		/// under the same parent, takes over its nested filters and name, and is mapped onto the
		/// existing proxy and tree node. The old filter is then disposed and the node's images
		/// updated.
		/// </summary>
		private void ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			LayerGroup group = new LayerGroup();

			// Copy the layer ids.
			foreach (object obj in mgr_.CurrentView)
			{
				LayerRecord record = obj as LayerRecord;
				if (record != null)
				{
					group.LayerIds.Add(record.RealLayer.ObjectId);
				}
			}

			// Remove the filter from the tree.
			LayerFilter parentFilter = proxy.RealFilter.Parent;
			parentFilter.NestedFilters.Remove(proxy.RealFilter);

			// Move it including its nested nodes into the new group.
			LayerFilterCollection oldNested = proxy.RealFilter.NestedFilters;
			LayerFilterCollection newNested = group.NestedFilters;
			// The nested filters are copied to a list first because the collection cannot change
			// while it is enumerated, and each must lose its old parent before the group accepts
			// it.
			ArrayList nestedList = new ArrayList();
			foreach (LayerFilter nested in oldNested)
			{
				nestedList.Add(nested);
			}
			foreach (LayerFilter nested in nestedList)
			{
				// We need to do this this way. Just adding would give an error
				// indicating that the filter already has a parent.
				oldNested.Remove(nested);
				newNested.Add(nested);
			}

			// Add the group to the tree.
			parentFilter.NestedFilters.Add(group);

			group.Name = proxy.RealFilter.Name;

			// Change the mappings
			mgr_.ReplaceFilterForProxy(proxy.RealFilter, group);
			proxy.RealFilter.Dispose();
			proxy.RealFilter = group;
			int image, imageSelected;
			mgr_.GetImages(group, proxy.TreeNode.TreeView.ImageList,
				out image, out imageSelected);
			proxy.TreeNode.ImageIndex = image;
			proxy.TreeNode.SelectedImageIndex = imageSelected;
		}

		/// <summary>
		/// Conversion needs one selected deletable filter that is neither an id filter nor
		/// generated, whose parent is generated or an id filter, and whose nested filters are all
		/// non-generated. Any generated child returns with the item still disabled.
		/// </summary>
		private void ID_MENUITEM_TREECTX_CONVERTFILTERTOGROUP_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = false;
			if (tvFilters_.SelectedNodes.Count == 1)
			{
				LayerFilter proxy = 
					((LayerFilterProxy)tvFilters_.SelectedNode.Tag).RealFilter;
				if (!proxy.IsIdFilter && !proxy.DynamicallyGenerated &&
					proxy.AllowDelete &&
					(proxy.Parent.DynamicallyGenerated || proxy.Parent.IsIdFilter))
				{
					// We only accept filters as child items.
					foreach (LayerFilter child in proxy.NestedFilters)
					{
						if (child.DynamicallyGenerated)
						{
							return;
						}
					}
					e.Enabled = true;
				}
			}
		}

		#region Visibility Menu
		/// <summary>
		/// These submenus act on SelectedNode, so the parent menu is enabled only when exactly one
		/// node is selected.
		/// </summary>
		private void ID_MENUITEM_TREECTX_VISIBILITY_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = tvFilters_.SelectedNodes.Count == 1;
		}
		/// <summary>
		/// Sets the property on the selected filter's proxy. The matching Off, Frozen and Thawed
		/// handlers below differ only in the property and value.
		/// </summary>
		private void ID_MENUITEM_TREECTX_VISIBILITY_ON_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsOn = true;
		}
		private void ID_MENUITEM_TREECTX_VISIBILITY_OFF_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsOn = false;
		}
		private void ID_MENUITEM_TREECTX_VISIBILITY_FROZEN_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsFrozen = true;
		}
		private void ID_MENUITEM_TREECTX_VISIBILITY_THAWED_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsFrozen = false;
		}
		#endregion

		#region Lock Menu
		private void ID_MENUITEM_TREECTX_LOCK_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = tvFilters_.SelectedNodes.Count == 1;
		}

		private void ID_MENUITEM_TREECTX_LOCK_LOCK_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsLocked = true;
		}

		private void ID_MENUITEM_TREECTX_LOCK_UNLOCK_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.IsLocked = false;
		}
		#endregion

		#region Viewport Menu
		/// <summary>
		/// Freeze in the current viewport maps to ViewportVisibilityCurrent = true, and thaw to
		/// false.
		/// </summary>
		private void ID_MENUITEM_TREECTX_VIEWPORT_FREEZE_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.ViewportVisibilityCurrent = true;
		}

		private void ID_MENUITEM_TREECTX_VIEWPORT_THAW_Click(object sender, EventArgs e)
		{
			LayerFilterProxy proxy = (LayerFilterProxy)tvFilters_.SelectedNode.Tag;
			proxy.ViewportVisibilityCurrent = false;
		}

		/// <summary>
		/// Viewport commands are disabled while TileMode is on. Otherwise they follow the
		/// single-selection rule.
		/// </summary>
		private void ID_MENUITEM_TREECTX_VIEWPORT_Update(object sender, UpdateUIEventArgs e)
		{
			if (mgr_.CurrentDatabase.TileMode)
			{
				e.Enabled = false;
			}
			else
			{
				e.Enabled = tvFilters_.SelectedNodes.Count == 1;
			}
		}
		#endregion

		#region isolate menu
		private void ID_MENUITEM_TREECTX_ISOLATEGROUP_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = tvFilters_.SelectedNodes.Count == 1;
		}

		/// <summary>
		/// Active-viewport isolation needs a layout, so it is disabled while TileMode is on.
		/// </summary>
		private void ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY_Update(object sender, UpdateUIEventArgs e)
		{
			if (mgr_.CurrentDatabase.TileMode)
			{
				e.Enabled = false;
			}
			else
			{
				e.Enabled = true;
			}
		}
		/// <summary>
		/// Each layer that passes the current filter is thawed and shown in the current viewport.
		/// Every other layer is frozen in that viewport only. A layer whose filter test throws
		/// InvalidPropertyValueException is reported, and the loop goes on with the next layer.
		/// </summary>
		private void ID_MENUITEM_TREECTX_ISOLATEGROUP_ACTIVEVIEWPORTONLY_Click(object sender, EventArgs e)
		{
			LayerFilterProxy lfp = mgr_.CurrentFilterProxy;
			foreach (LayerRecord record in mgr_.AllLayers)
			{
				try
				{
					if (lfp.RealFilter.Filter(record.RealLayer))
					{
						record.IsFrozen = false;
						record.ViewportVisibilityCurrent = false;
						continue;
					}
					record.ViewportVisibilityCurrent = true;
				}
				catch (InvalidPropertyValueException e1)
				{
					LayerViewManager.ReportError(e1);
				}
			}
		}

		/// <summary>
		/// Layers that fail the current filter are frozen everywhere. Layers that pass are left as
		/// they are and are not thawed. Errors are reported per layer, as in the active-viewport
		/// variant.
		/// </summary>
		private void ID_MENUITEM_TREECTX_ISOLATEGROUP_ALLVIEWPORTS_Click(object sender, EventArgs e)
		{
			LayerFilterProxy lfp = mgr_.CurrentFilterProxy;
			foreach (LayerRecord record in mgr_.AllLayers)
			{
				try
				{
					if (!lfp.RealFilter.Filter(record.RealLayer))
					{
						record.IsFrozen = true;
					}
				}
				catch (InvalidPropertyValueException e1)
				{
					LayerViewManager.ReportError(e1);
				}
			}
		}
		#endregion

		/// <summary>
		/// A position below zero means the grid has no current row, which is the empty-list case.
		/// </summary>
		private void EnableIfListNotEmpty(UpdateUIEventArgs e)
		{
			if (gridLayers_.ListManager.Position < 0)
			{
				e.Enabled = false;
			}
			else
			{
				e.Enabled = true;
			}
		}

		private void ID_MENUITEM_LISTCTX_MAKECURRENT_Click(object sender, EventArgs e)
		{
			gridLayers_.SetCurrentLayer();
		}

		/// <summary>
		/// Only one selected row that is a layer can become current. Filter rows shown in the list
		/// are excluded.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_MAKECURRENT_Update(object sender, UpdateUIEventArgs e)
		{
			EnableIfListNotEmpty(e);
			if (e.Enabled)
			{
				if (gridLayers_.MultipleSelection || 
					gridLayers_.ListManager.Current as LayerFilterProxy != null)
				{
					e.Enabled = false;
				}
			}
		}

		/// <summary>
		/// The new layer is based on the layer in the current row, or on none when the list is
		/// empty or that row is not a layer. AddNewLayer returns the new row, whose Name cell is
		/// then put into edit mode.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_NEWLAYER_Click(object sender, EventArgs e)
		{
			LayerRecord referenceLayer = null;
			if (gridLayers_.ListManager.Position >= 0)
			{
				referenceLayer = mgr_.CurrentView[gridLayers_.CurrentRowIndex] as
					LayerRecord;
			}
			else
			{
				// Mono's grid moves to the first row of an empty list before it has built it, and
				// paints it before the layer has its properties: it is unbound while the layer is
				// made and bound anew after.
				gridLayers_.DataSource = null;
			}
			int row = mgr_.AddNewLayer(referenceLayer);
			if (gridLayers_.DataSource == null)
				gridLayers_.DataSource = mgr_.CurrentView;

			// Initiate editing
			LayerGridTextColumn col = (LayerGridTextColumn)
				gridLayers_.TableStyle.GridColumnStyles["Name"];
			// The current cell is moved to the new row before editing begins, so the edit opens on
			// that row.
			gridLayers_.CurrentCell = new DataGridCell(row, 1);
			if (gridLayers_.BeginEdit(col, row))
			{
				col.BeginEdit(gridLayers_.ListManager, row);
			}
		}

		/// <summary>
		/// Toggles the erase mark on each selected layer that may be erased, so deleting rows
		/// already marked unmarks them. count holds the selected layers not yet marked, and
		/// numToDelete the ones marked afterwards. Selecting three unmarked layers, one protected,
		/// gives 3 and 2, so the single-layer message is shown with 3.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_DELETELAYER_Click(object sender, EventArgs e)
		{
			// Mark the layers for erasure if allowed.  Count the
			// layers that we cannot erase.
			checkBoxLayerUsage_.Checked = true;
			int numToDelete = 0;
			int count = 0;
			for (int idx = 0; idx < mgr_.CurrentView.Count; ++idx)
			{
				if (gridLayers_.IsSelected(idx))
				{
					LayerRecord record = mgr_.CurrentView[idx] as LayerRecord;
					if (record != null)
					{
						if (!record.IsErased)
						{
							++count;
						}
						if (record != null)
						{
							// Some layers are not allowed to be deleted.
							if (record.AllowErase)
							{
								record.IsErased = !record.IsErased;
							}
							if (record.IsErased)
							{
								++numToDelete;
							}
						}
					}
				}
			}
			// If we did not erase all the layers, notify the user why
			// some were not marked for erasing.
			if (count !=  numToDelete)
			{
				int notErased = count - numToDelete; 
				string message = null;
				// There is one erased and the user selected one.
				if (notErased == 1 && count == 1)
				{
					message = LocalResources.GetString("IDS_NOM_LAYER_DELETE");
				}
				else if (notErased == 1)
				{
					message = String.Format(LocalResources.GetString(
						"IDS_NOM_LAYER_DELETE_SINGLE"), count);
				}
				else if (notErased > 1)
				{
					message = String.Format(LocalResources.GetString(
						"IDS_NOM_LAYER_DELETE_MULTIPLE"), notErased, count);
				}
				LayerViewManager.ShowMessage(
					message + "\n\n" + LocalResources.GetString(
					"IDS_NOM_LAYER_DELETE_RULES"));
			}
		}
		/// <summary>
		/// Delete needs at least one selected row that is a layer. Selections made only of filter
		/// rows leave it disabled.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_DELETELAYER_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = false;
			for (int idx = 0; idx < mgr_.CurrentView.Count; ++idx)
			{
				// We only want to allow delete if there are layers.
				if (gridLayers_.IsSelected(idx) &&
					mgr_.CurrentView[idx] as LayerRecord != null)
				{
					e.Enabled = true;
					break;
				}
			}
		}

		/// <summary>
		/// The grid is first scrolled to its right end so the Description column is in view, and
		/// DoEvents lets that scroll finish before the current row's Description cell enters edit
		/// mode.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION_Click(object sender, EventArgs e)
		{
			LayerGridTextColumn col = (LayerGridTextColumn)
				gridLayers_.TableStyle.GridColumnStyles["Description"];

			gridLayers_.InvokeScroll(gridLayers_.HorizontalScrollBar,
				new ScrollEventArgs(ScrollEventType.Last,
				gridLayers_.HorizontalScrollBar.Maximum));
			System.Windows.Forms.Application.DoEvents();
			gridLayers_.Enabled = true;
			if (gridLayers_.BeginEdit(col, gridLayers_.CurrentRowIndex))
			{
				col.BeginEdit(gridLayers_.ListManager,
					gridLayers_.CurrentRowIndex);
			}
			
		}
		/// <summary>
		/// Only the current row, when selected and with a non-null Description, can have its
		/// description edited.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = false;
			if (gridLayers_.ListManager.Position < 0)
			{
				return;
			}
			 
			if (gridLayers_.IsSelected(gridLayers_.CurrentRowIndex) &&
				((AbstractLayerRecord)
				mgr_.CurrentView[gridLayers_.CurrentRowIndex]).Description != null)
			{
				e.Enabled = true;
			}
		}

		/// <summary>
		/// Selected layer records are collected first, walking from the end, and removed
		/// afterwards, so removing rows cannot shift indexes that are still to be checked. Filter
		/// rows are ignored.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER_Click(object sender, EventArgs e)
		{
			ArrayList selectedItems = new ArrayList();
			for (int i = gridLayers_.ListManager.Count - 1; i >= 0; --i)
			{
				if (gridLayers_.IsSelected(i))
				{
					LayerRecord record = 
						gridLayers_.ListManager.List[i] as LayerRecord;
					if (record != null)
					{
						selectedItems.Add(record);
					}
				}
			}
			foreach (LayerRecord record in selectedItems)
			{
				mgr_.CurrentView.RemoveLayer(mgr_.CurrentFilterProxy,
					record, false);
			}
			mgr_.CurrentFilterProxy.Invalidate();
			mgr_.CurrentView.FireReset();
		}

		/// <summary>
		/// Removal applies only while the current filter is a group shown without inversion.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_REMOVEFROMGROUPFILTER_Update(object sender, UpdateUIEventArgs e)
		{
			EnableIfListNotEmpty(e);
			if (mgr_.CurrentFilterProxy.RealFilter as LayerGroup == null ||
				mgr_.InvertFilter)
			{
				e.Enabled = false;
			}
		}

		private void ID_MENUITEM_LISTCTX_SELECTALL_Click(object sender, EventArgs e)
		{
			gridLayers_.SelectAll();
		}
		private void ID_MENUITEM_LISTCTX_SELECTALL_Update(object sender, UpdateUIEventArgs e)
		{
			EnableIfListNotEmpty(e);
		}

		private void ID_MENUITEM_LISTCTX_CLEARALL_Click(object sender, EventArgs e)
		{
			gridLayers_.UnSelectAll();
		}
		private void ID_MENUITEM_LISTCTX_CLEARALL_Update(object sender, UpdateUIEventArgs e)
		{
			EnableIfListNotEmpty(e);
		}

		private void ID_MENUITEM_LISTCTX_INVERTSELECTION_Click(object sender, EventArgs e)
		{
			gridLayers_.InvertSelection();
		}
		private void ID_MENUITEM_LISTCTX_INVERTSELECTION_Update(object sender, UpdateUIEventArgs e)
		{
			EnableIfListNotEmpty(e);
		}

		/// <summary>
		/// After selecting all rows, the current layer is deselected. When that layer is also the
		/// grid's current row, the selection is moved away from it instead of unselecting the row
		/// directly.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT_Click(object sender, EventArgs e)
		{
			gridLayers_.SelectAll();
			int currentLayer = gridLayers_.FindItem(mgr_.CurrentLayer);
			if (currentLayer == gridLayers_.CurrentRowIndex)
			{
				gridLayers_.MoveSelectionAwayFromCurrent(gridLayers_.CurrentCell.ColumnNumber);
			}
			else
			{
				gridLayers_.UnSelect(currentLayer);
			}
		}
		/// <summary>
		/// Enabled only when the current layer appears in the grid's list.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_SELECTALLBUTCURRENT_Update(object sender, UpdateUIEventArgs e)
		{
			if (gridLayers_.FindItem(mgr_.CurrentLayer) < 0)
			{
				e.Enabled = false;
			}
			else
			{
				e.Enabled = true;
			}
		}

		#region Filter Checkbox
		private void checkBoxInvert__CheckedChanged(object sender, EventArgs e)
		{
			mgr_.InvertFilter = checkBoxInvert_.Checked;
		}

		/// <summary>
		/// Toggling the check box raises CheckedChanged, which already writes mgr_.InvertFilter.
		/// The next line writes the same value again, so menu and box stay in step.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_INVERTLAYERFILTER_Click(object sender, EventArgs e)
		{
			checkBoxInvert_.Checked = !checkBoxInvert_.Checked;
			mgr_.InvertFilter = checkBoxInvert_.Checked;
		}
		private void ID_MENUITEM_LISTCTX_INVERTLAYERFILTER_Update(object sender, UpdateUIEventArgs e)
		{
			e.Checked = mgr_.InvertFilter;
		}
		#endregion

		private void checkBoxApplyToToolbars__CheckedChanged(object sender, EventArgs e)
		{
			mgr_.ApplyToToolbar = checkBoxApplyToToolbars_.Checked;
		}

		/// <summary>
		/// Depth-first, parent before children, so the root filter's name comes first. Names are
		/// added as found, duplicates included.
		/// </summary>
		internal void CollectNames(LayerFilter filter, StringCollection names)
		{
			names.Add(filter.Name);
			foreach (LayerFilter nestedFilter in filter.NestedFilters)
			{
				CollectNames(nestedFilter, names);
			}
		}

		/// <summary>
		/// Rebuilds the submenu on every update so it lists the current filters. Each item's click
		/// looks its filter up by text through FindFilter.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_LAYERFILTERS_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = true;
			StringCollection filterNames = new StringCollection();
			CollectNames(mgr_.RootFilter, filterNames);
			MenuItem parent = (MenuItem)sender;
			parent.MenuItems.Clear();
			foreach (string name in filterNames)
			{
				MenuItem child = new MenuItem();
				child.Text = name;
				child.Click += new EventHandler(LayerFilter_OnClick);
				parent.MenuItems.Add(child);
			}
		}
		private void LayerFilter_OnClick(Object sender, EventArgs e)
		{
			LayerFilterProxy proxy = mgr_.FindFilter(((MenuItem)sender).Text);
			mgr_.CurrentFilterProxy = proxy;
		}

		private void ID_MENUITEM_LISTCTX_SAVELAYERSTATES_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = true;
		}

		/// <summary>
		/// Saving a layer state can change viewport settings, so the current viewport's data is
		/// read again from the database afterwards.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_SAVELAYERSTATES_Click(object sender, EventArgs e)
		{
			LayerUtilities.ShowLayerStateSaveDialog();
			mgr_.CurrentViewport.Initialize(mgr_.CurrentDatabase);
		}

		private void ID_MENUITEM_LISTCTX_RESTORELAYERSTATE_Update(object sender, UpdateUIEventArgs e)
		{
			e.Enabled = true;
		}

		/// <summary>
		/// A restored layer state can change any layer. The list is reloaded with its selection
		/// kept, a regen is flagged, and the viewport data and current layer are re-read before the
		/// view is reset.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_LAYERSTATEMANAGER_Click(object sender, EventArgs e)
		{
			LayerUtilities.ShowLayerStateManagerDialog();
			RefreshLayerList();
			mgr_.RegenRequired = 1;
			mgr_.CurrentViewport.Initialize(mgr_.CurrentDatabase);
			mgr_.UpdateCurrentLayer();
			mgr_.CurrentView.FireReset();
		}

		private void ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST_Update(object sender, UpdateUIEventArgs e)
		{
			e.Checked = mgr_.DisplayFiltersInLayerList;
		}

		/// <summary>
		/// Flips whether filter rows appear in the grid and rebuilds the view with the new setting.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_DISPLAYFILTERSINLAYERLIST_Click(object sender, EventArgs e)
		{
			mgr_.DisplayFiltersInLayerList = !mgr_.DisplayFiltersInLayerList;
			mgr_.CurrentView.SetCurrentView(mgr_.CurrentFilterProxy, 
				mgr_.DisplayFiltersInLayerList, mgr_.InvertFilter);
		}

		/// <summary>
		/// Regenerates the usage data for the new setting and rebuilds the view, saving the
		/// selection before and restoring it after.
		/// </summary>
		private void checkBoxLayerUsage__CheckedChanged(object sender, EventArgs e)
		{
			mgr_.ShowLayerUsage = checkBoxLayerUsage_.Checked;
			mgr_.GenerateLayerUsageData();
			gridLayers_.SaveSelection(true);
			mgr_.CurrentView.SetCurrentView(mgr_.CurrentFilterProxy, 
				mgr_.DisplayFiltersInLayerList, mgr_.InvertFilter);
			gridLayers_.RestoreSelection();
		}

		/// <summary>
		/// Hiding remembers the splitter position and collapses the tree to width 0. Showing goes
		/// through RestoreTree, which also sets the flag.
		/// </summary>
		private void ID_MENUITEM_LISTCTX_SHOWFILTERTREE_Click(object sender, EventArgs e)
		{
			if (showFilterTree_)
			{
				defaultSplitPosition_ = splitter_.SplitPosition;
				splitter_.SplitPosition = 0;
				showFilterTree_ = false;
			}
			else
			{
				RestoreTree();
			}
		}
		private void ID_MENUITEM_LISTCTX_SHOWFILTERTREE_Update(object sender, UpdateUIEventArgs e)
		{
			e.Checked = showFilterTree_;
		}

		/// <summary>
		/// Static, so LoadForm subscribers are shared by every MainForm and stay referenced until
		/// removed. The Synchronized accessors lock on the class type, so add and remove can be
		/// called from several threads.
		/// </summary>
		private static System.EventHandler loadFormHandlers_ = null;

		public static event System.EventHandler LoadForm
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				loadFormHandlers_ += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				loadFormHandlers_ -= value;
			}
		}

		/// <summary>
		/// Raises LoadForm with this form as sender before the standard Load event, and centers on
		/// the owner. It then applies the saved layout. With the tree hidden, the saved position
		/// goes into defaultSplitPosition_ and the splitter stays at 0. Each column's default width
		/// is parsed from a localized resource string, so a missing or non-numeric entry makes
		/// int.Parse throw.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			if (loadFormHandlers_ != null)
				loadFormHandlers_(this, new EventArgs());
			CenterToParent();
			base.OnLoad (e);
			using (IConfigurationSection section = 
					   Autodesk.AutoCAD.ApplicationServices.Application.UserConfigurationManager.OpenDialogSection(this))
			{
				showFilterTree_ = (bool)section.ReadProperty("ShowFilterTree", showFilterTree_);
				if (showFilterTree_)
				{
					splitter_.SplitPosition = (int)section.ReadProperty("SplitPosition",
						splitter_.SplitPosition);
				}
				else
				{
					splitter_.SplitPosition = 0;
					defaultSplitPosition_ = (int)section.ReadProperty(
						"SplitPosition", defaultSplitPosition_);
				}
				using (IConfigurationSection subsection = 
						   section.CreateSubsection(PrefTagColumnWidths))
				{
					foreach (System.Windows.Forms.DataGridColumnStyle col in
								 gridLayers_.TableStyle.GridColumnStyles)
					{
						col.Width = (int)subsection.ReadProperty(col.MappingName,
							int.Parse(LocalResources.GetString(
							"LayerDefaultColumnWidth_" + col.MappingName)));
					}
				}
			}
			
			// When this flag is on, the New Layer button and menu item are removed from the list
			// toolbar and the grid menu.
			if (Utils.IsFlagOn(276u))
			{
				tbList_.Buttons.Remove(tbbtnNewLayer_);
				cmLayerView_.MenuItems.Remove(ID_MENUITEM_LISTCTX_NEWLAYER);
			}

			// Gives the grid initial focus.
			gridLayers_.Select();

			// We need to trigger a resize after loading all the
			// configuration.
			int nativePosition = splitter_.SplitPosition;
			// Moving to 0 and back makes the splitter move even when the saved position equals the
			// current one, so the dependent layout is recomputed.
			splitter_.SplitPosition = 0;
			splitter_.SplitPosition = nativePosition;
			System.Drawing.Size ms = this.MinimumSize;

			// Remember the width of the "Apply to Toolbars" label is dynamic.
			ms.Width = Width - (btnOK_.Left - checkBoxApplyToToolbars_.Right);
			MinimumSize = ms;
		}

		/// <summary>
		/// Saves defaultSplitPosition_ instead of 0 while the tree is hidden, so the next load can
		/// reopen it at a usable width. The column widths are written under their MappingName keys.
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			using (IConfigurationSection section = 
					   Autodesk.AutoCAD.ApplicationServices.Application.UserConfigurationManager.OpenDialogSection(this))
			{
				int position = splitter_.SplitPosition;
				if (!showFilterTree_)
				{
					position = defaultSplitPosition_;
				}
				section.WriteProperty("SplitPosition", position );
				section.WriteProperty("ShowFilterTree", showFilterTree_ );
				using (IConfigurationSection subsection = 
						   section.CreateSubsection(PrefTagColumnWidths))
				{
					foreach (System.Windows.Forms.DataGridColumnStyle col in
								 gridLayers_.TableStyle.GridColumnStyles)
					{
						subsection.WriteProperty(col.MappingName, col.Width);
					}
				}
			}
			base.OnClosed (e);
		}

		/// <summary>
		/// Sets the thread's UI culture from the product's locale before the form exists, so the
		/// resources read in InitializeComponent are localized. The filter-change handler is
		/// attached before LoadConfiguration, so the first filter selection already resets the
		/// quick filter. ShowModalDialog blocks until the dialog closes, and the handler is removed
		/// in finally.
		/// </summary>
		internal static void RunForm(IWin32Window owner, Database db)
		{
            // Set AutoCAD's culture onto user interface
            System.Threading.Thread.CurrentThread.CurrentUICulture = new CultureInfo(SystemObjects.DynamicLinker.ProductLcid, true);    
            using (MainForm mainform = new MainForm())
			{
				using (mainform.mgr_ = new LayerViewManager(db, mainform.imageList1_))
				{
					mainform.mgr_.CurrentFilterChanged += new LayerViewManager.CurrentFilterChangedEventHandler(
						mainform.mgr__CurrentFilterChanged);
					try
					{
						mainform.LoadConfiguration(db);
						Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(owner, mainform);
					}
					finally
					{
						mainform.mgr_.CurrentFilterChanged -= new LayerViewManager.CurrentFilterChangedEventHandler(
							mainform.mgr__CurrentFilterChanged);
					}
				}
			}
		}

		/// <summary>
		/// Makes the splitter at least reach the right edge of the first tree node, preferring the
		/// remembered default when it is wider. With the node ending at 150 and a default of 220,
		/// the position becomes 220; with a default of 100 it becomes 150.
		/// </summary>
		private void RestoreTree()
		{
			// Show the filter tree.
			int filterRightSide = tvFilters_.Nodes[0].Bounds.Right;
			if (splitter_.SplitPosition < filterRightSide)
			{
				if (defaultSplitPosition_ > filterRightSide)
				{
					splitter_.SplitPosition = defaultSplitPosition_;
				}
				else
				{
					splitter_.SplitPosition = filterRightSide;
				}
			}
			showFilterTree_ = true;
		}

		/// <summary>
		/// Keeps the list toolbar and the current-layer status bar aligned with the splitter. The
		/// target is clamped between half the separator's width past the tree toolbar and Width -
		/// MinListWidth. With the toolbar at 300 and the splitter at 350, both move right by 50 and
		/// the status bar narrows by 50, so its right edge stays.
		/// </summary>
		private void splitter__SplitterMoved(object sender, SplitterEventArgs e)
		{
			EnsureMinListWidth();
			int splitterLeft = (splitter_.SplitPosition + splitter_.Parent.Left);
			int minAbsPos = tbTree_.Right + 
				(tbTree_.Buttons[2].Rectangle.Width/2);
			if (splitterLeft < minAbsPos)
			{
				splitterLeft = minAbsPos;
			}
			int maxAbsPos = Width - MinListWidth;
			if (splitterLeft > maxAbsPos)
			{
				splitterLeft = maxAbsPos;
			}
			
			int deltaX = splitterLeft - tbList_.Left;
			tbList_.Left += deltaX;
			statusBar_.Left += deltaX;
			statusBar_.Width -= deltaX;
		}

		/// <summary>
		/// The splitter's absolute left edge is its position plus the left of its parent panel. It
		/// is pulled back when fewer than MinListWidth pixels would remain.
		/// </summary>
		private void EnsureMinListWidth()
		{
			int splitterLeft = (splitter_.SplitPosition + splitter_.Parent.Left);
			if (splitterLeft > Width - MinListWidth)
			{
				splitter_.SplitPosition = Width - MinListWidth - splitter_.Parent.Left;
			}
		}

		/// <summary>
		/// Enforces the list minimum before the base class lays out the resized form.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			EnsureMinListWidth();
			base.OnResize (e);
		}

		/// <summary>
		/// The grey prompt text stands for no quick filter. Any other text is handed to the view,
		/// and the box then shows the value the view kept.
		/// </summary>
		private void editQuickFilter__TextChanged(object sender, EventArgs e)
		{
			if (editQuickFilter_.Text == LocalResources.GetString("QuickFilterPrompt"))
			{
				mgr_.CurrentView.QuickFilter = null;
			}
			else
			{
				mgr_.CurrentView.QuickFilter = editQuickFilter_.Text;
				editQuickFilter_.Text = mgr_.CurrentView.QuickFilter;
			}
		}

		/// <summary>
		/// Any change of current filter returns the box to the grey prompt, which through
		/// TextChanged clears the view's quick filter.
		/// </summary>
		private void mgr__CurrentFilterChanged(object sender, 
			LayerViewManager.CurrentFilterChangedEventArgs e)
		{
			editQuickFilter_.Text = LocalResources.GetString("QuickFilterPrompt");
			editQuickFilter_.ForeColor = Color.FromKnownColor(KnownColor.GrayText);
		}

		/// <summary>
		/// Entering the box over the prompt clears it and switches to normal text color. Typing the
		/// star and placing the caret are posted with BeginInvoke so they run after the focus
		/// change has been processed.
		/// </summary>
		private void editQuickFilter__Enter(object sender, EventArgs e)
		{
			if (editQuickFilter_.Text == LocalResources.GetString("QuickFilterPrompt"))
			{
				editQuickFilter_.ForeColor = Color.FromKnownColor(KnownColor.WindowText);
				editQuickFilter_.Clear();
				System.Windows.Forms.Application.DoEvents();
				BeginInvoke(new MethodInvoker(SendStar));
			}
		}
		/// <summary>
		/// Puts a star in the box, which TextChanged passes to the view as the quick filter, and
		/// then posts the caret placement.
		/// </summary>
		private void SendStar()
		{
			System.Windows.Forms.Application.DoEvents();
			editQuickFilter_.Text = "*";
			System.Windows.Forms.Application.DoEvents();
			BeginInvoke(new MethodInvoker(SendSelection));
		}
		private void SendSelection()
		{
			System.Windows.Forms.Application.DoEvents();
			// Since there is no way to select backwards, this works fairly well.
			editQuickFilter_.SelectionLength = 0;
			System.Windows.Forms.Application.DoEvents();
			editQuickFilter_.SelectionStart = 0;
		}

		/// <summary>
		/// When the box is left without a usable pattern, as reported by FilterComponent.IsSet, the
		/// grey prompt returns.
		/// </summary>
		private void editQuickFilter__Leave(object sender, EventArgs e)
		{
			if (!FilterComponent.IsSet(editQuickFilter_.Text))
			{
				editQuickFilter_.ForeColor = Color.FromKnownColor(KnownColor.GrayText);
				editQuickFilter_.Text = LocalResources.GetString("QuickFilterPrompt");
			}
		}

		/// <summary>
		/// The grid is found through the SourceControl of the context menu that owns the item, so
		/// the same handlers can serve any BaseGrid that uses this header menu.
		/// </summary>
		private void ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS_Click(object sender, EventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			((BaseGrid)((ContextMenu)item.Parent).SourceControl).
				MaximizeColumnWidths();
		}

		private void ID_LISTHEADERCTX_MAXIMIZEALLCOLUMNS_Update(object sender, UpdateUIEventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			e.Enabled = ((BaseGrid)((ContextMenu)item.Parent).SourceControl).ListManager.Count > 0;
		}

		private void ID_LISTHEADERCTX_MAXIMIZECOLUMN_Click(object sender, EventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			BaseGrid grid = (BaseGrid)((ContextMenu)item.Parent).SourceControl;
			// The column to widen is the one under the point where the context menu was opened.
			DataGrid.HitTestInfo hit = grid.HitTest(grid.LastContextMenuPos);
			grid.MaximizeColumnWidth(grid.TableStyle.GridColumnStyles[hit.Column]);
		}

		private void ID_LISTHEADERCTX_MAXIMIZECOLUMN_Update(object sender, UpdateUIEventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			e.Enabled = ((BaseGrid)((ContextMenu)item.Parent).SourceControl).ListManager.Count > 0;
		}

		/// <summary>
		/// Any change to the grid's list enables Apply. Only btnApply__Click disables it again.
		/// </summary>
		private void CurrentView_ListChanged(object sender, ListChangedEventArgs e)
		{
			btnApply_.Enabled = true;
		}

		private void mgr__CurrentLayerChanged(object sender, LayerViewManager.CurrentItemChangedEventArgs e)
		{
			btnApply_.Enabled = true;
		}

		/// <summary>
		/// Right-clicking a column header opens the column-width menu; anywhere else in the grid
		/// opens the layer menu.
		/// </summary>
		private void gridLayers__ContextMenuPopping(object sender, BaseGrid.ContextMenuPoppingEventArgs e)
		{
			e.Menu = cmLayerView_;
			if (e.HitTestInfo.Type == DataGrid.HitTestType.ColumnHeader)
			{
				e.Menu = cmGridHeader_;
			}
		}

		private void btnHelp__Click(object sender, EventArgs e)
		{
			helpProvider_.InvokeHelp();
		}

		// For the unit tests only
		public System.Windows.Forms.ToolBar TreeToolBar
		{
			get
			{
				return tbTree_;
			}
		}
		public System.Windows.Forms.ToolBar ListToolBar
		{
			get
			{
				return tbList_;
			}
		}
		public System.Windows.Forms.ContextMenu TreeContextMenu
		{
			get
			{
				return cmTreeView_;
			}
		}
		public System.Windows.Forms.ContextMenu ListContextMenu
		{
			get
			{
				return cmLayerView_;
			}
		}
		public System.Windows.Forms.StatusBar ListStatusBar
		{
			get
			{
				return statusBar_;
			}
		}

		private void tvFilters__DoubleClick(object sender, EventArgs e)
		{
			ShowFilterPropertiesDialog();
		}

		/// <summary>
		/// Returns the layer behind the grid's current row, or null when that row is a filter or
		/// the list is empty.
		/// </summary>
		public LayerTableRecord GetLayerInFocus()
		{
			LayerRecord cl = gridLayers_.ListManager.Current as LayerRecord;
			if (cl != null)
			{
				return cl.RealLayer;
			}
			return null;
		}

		/// <summary>
		/// Static and read by the constructor, so it must be set before a MainForm is created for
		/// help to find its file.
		/// </summary>
		public static string HelpFile
		{
			get
			{
				return helpFile_;
			}

			set
			{
				helpFile_ = value;
			}
		}
		static string helpFile_;
	}
}
