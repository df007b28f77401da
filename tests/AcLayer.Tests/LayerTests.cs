using System;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;
using static AcLayer.Tests.LayerDialog;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AcLayer.Tests
{
	// Layer jobs of the manager opened by `layer` in the host stand-in, on layers 0, Defpoints,
	// Walls (in use), Doors and Windows.
	public class LayerTests
	{
		[Fact]
		public void LayerOpensTheManagerListingEveryLayer()
		{
			string[] rows = null;
			string status = null, current = null;
			// The after script is empty, so only what the step read is checked; the step must
			// close the dialog itself, or Run cancels everything after its timeout and fails.
			Run("", On("MainForm", f =>
			{
				rows = Rows(Grid(f));
				status = ((StatusBar)Get(f, "statusBarOverall_")).Panels[0].Text;
				current = ((StatusBar)Get(f, "statusBar_")).Panels[0].Text;
				Press(f, "btnCancel_");
			}));
			// Rows come sorted by name, with 0 and Defpoints, which Setup did not make, ahead of
			// its three layers.
			Assert.Equal(new[] { "0", "Defpoints", "Doors", "Walls", "Windows" }, rows);
			Assert.Equal("All: 5 layers displayed of 5 total layers", status);
			Assert.Equal("Current layer: 0", current);
		}

		[Fact]
		public void ColumnsFitBesideTheVerticalScrollBarWithoutAHorizontalOne()
		{
			string setup = Setup;
			// Thirty more layers give 35 rows, more than the grid shows at once, so the vertical
			// bar must appear.
			for (int i = 0; i < 30; i++) setup += "LAYERNEW\nL" + i + "\n";
			// Each flag starts at the value that fails, so a bar the step never read cannot pass.
			bool vertical = false, horizontal = true;
			Run(setup, "", On("MainForm", f =>
			{
				vertical = ((ScrollBar)Get(Grid(f), "VertScrollBar")).Visible;
				horizontal = ((ScrollBar)Get(Grid(f), "HorizScrollBar")).Visible;
				Press(f, "btnCancel_");
			}));
			Assert.True(vertical);
			Assert.False(horizontal);
		}

		[Fact]
		public void NewLayerIsNamedInTheGridAndRenameKeepsItsSettings()
		{
			string output = Run("LAYERS\n", On("MainForm", f =>
			{
				DataGrid grid = Grid(f);
				// The new layer's handler leaves its name cell in edit, so Type can name it at
				// once.
				Click(f, "ID_MENUITEM_LISTCTX_NEWLAYER_Click");
				Type(grid, "Name", "Stairs");
				Rename(grid, "Doors");
				Type(grid, "Name", "Gates");
				Press(f, "btnOK_");
			}));
			Assert.Contains(" Stairs on thawed unlocked", output);
			Assert.Contains(" Gates on thawed unlocked", output);
			// Doors is gone from the listing, so the rename replaced its name rather than adding a
			// layer.
			Assert.DoesNotContain(" Doors ", output);
		}

		[Fact]
		public void DuplicateOrInvalidNameIsRefusedWithItsMessage()
		{
			string duplicate = null, invalid = null;
			string output = Run("LAYERS\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					Rename(grid, "Doors");
					// walls differs from Walls only in case and is still refused; each refusal
					// opens a message box, answered by the matching MessageBoxForm step below, and
					// the edit stays open, which the next Type checks.
					Type(grid, "Name", "walls");
					Type(grid, "Name", "Do<ors");
					// Escape drops the rename, so Doors keeps its name.
					Escape(grid, "Name");
					Press(f, "btnOK_");
				}),
				On("MessageBoxForm", box => duplicate = Answer(box, DialogResult.OK)),
				On("MessageBoxForm", box => invalid = Answer(box, DialogResult.OK)));
			Assert.Equal("A layer with this name already exists.", duplicate);
			Assert.Equal("A layer name cannot contain these characters: <>/\\\":;?*|=`", invalid);
			Assert.Contains(" Doors on thawed", output);
		}

		[Fact]
		public void DeleteMarksTheSelectedLayerAndRefusesLayerZeroAndOneInUse()
		{
			string refused = null, inUse = null;
			string output = Run("LAYERS\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// Doors is only marked here; it leaves the drawing when OK applies the
					// changes.
					Select(grid, "Doors");
					Click(f, "ID_MENUITEM_LISTCTX_DELETELAYER_Click");
					// Layer 0 and Walls, in use by Setup's point, are each refused with a message
					// box, answered in order by the two steps below.
					Select(grid, "0");
					Click(f, "ID_MENUITEM_LISTCTX_DELETELAYER_Click");
					Select(grid, "Walls");
					Click(f, "ID_MENUITEM_LISTCTX_DELETELAYER_Click");
					Press(f, "btnOK_");
				}),
				On("MessageBoxForm", box => refused = Answer(box, DialogResult.OK)),
				On("MessageBoxForm", box => inUse = Answer(box, DialogResult.OK)));
			Assert.StartsWith("The selected layer was not deleted.", refused);
			Assert.StartsWith("The selected layer was not deleted.", inUse);
			Assert.Contains(" Walls on", output);
			Assert.DoesNotContain(" Doors ", output);
			// The star marks the current layer in the listing.
			Assert.Contains("*0 on", output);
			Assert.Contains(" Windows on", output);
		}

		[Fact]
		public void SetCurrentMakesTheLayerCurrentButNotAFrozenOne()
		{
			string refused = null;
			// The extra LAYERSET in setup freezes Windows before the manager opens.
			string output = Run(Setup + "LAYERSET\nWindows\nFreeze\n", "LAYERS\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					Select(grid, "Windows");
					Click(f, "ID_MENUITEM_LISTCTX_MAKECURRENT_Click");
					Select(grid, "Doors");
					Click(f, "ID_MENUITEM_LISTCTX_MAKECURRENT_Click");
					Press(f, "btnOK_");
				}),
				On("MessageBoxForm", box => refused = Answer(box, DialogResult.OK)));
			// Windows is refused, while Doors, made current after it, is listed with the star.
			Assert.Equal("A frozen, deleted or external-reference layer cannot be made current.", refused);
			Assert.Contains("*Doors on", output);
		}

		[Fact]
		public void PropertiesChangeThroughTheGridAndTheHostPickers()
		{
			// prepare adds the DASHED linetype that the picker then offers.
			string refused = null;
			// A drawing with named plot styles (PlotStyleMode off), where layers take plot style names.
			Run(Setup, db => { AddLinetype(db, "DASHED"); db.PlotStyleMode = false; }, "",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// Each check-box column toggles on one click; freezing 0, current since Setup
					// ends with CLAYER 0, is refused by the message box answered below.
					ClickCell(grid, Row(grid, "Windows"), Column(grid, "IsOn"));
					ClickCell(grid, Row(grid, "Windows"), Column(grid, "IsFrozen"));
					ClickCell(grid, Row(grid, "Doors"), Column(grid, "IsLocked"));
					ClickCell(grid, Row(grid, "Doors"), Column(grid, "IsPlottable"));
					ClickCell(grid, Row(grid, "0"), Column(grid, "IsFrozen"));
					// The color, linetype, lineweight and plot style cells each open the host's
					// picker, answered in this order by the four PickerForm steps.
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "Color"));
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "LinetypeName"));
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "LineWeight"));
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "PlotStyleName"));
					Click(f, "ID_MENUITEM_LISTCTX_CHANGEDESCRIPTION_Click");
					Type(grid, "Description", "Outer walls");
					Press(f, "btnOK_");
				}),
				On("MessageBoxForm", box => refused = Answer(box, DialogResult.OK)),
				On("PickerForm", p => Pick(p, "1")),
				On("PickerForm", p => Pick(p, "DASHED")),
				On("PickerForm", p => Pick(p, "LineWeight050")),
				On("PickerForm", p => Pick(p, "Style1")));
			// With no after script, the checks read the layers from the drawing itself.
			Assert.Equal("The current layer cannot be frozen.", refused);
			Assert.True(Layer("Windows").IsOff);
			Assert.True(Layer("Windows").IsFrozen);
			Assert.True(Layer("Doors").IsLocked);
			Assert.False(Layer("Doors").IsPlottable);
			Assert.False(Layer("0").IsFrozen);
			LayerTableRecord walls = Layer("Walls");
			Assert.Equal("1", walls.Color.ToString());
			Assert.Equal("DASHED", ((LinetypeTableRecord)Open(walls.LinetypeObjectId)).Name);
			Assert.Equal(LineWeight.LineWeight050, walls.LineWeight);
			Assert.Equal("Style1", walls.PlotStyleName);
			Assert.Equal("Outer walls", walls.Description);
		}

		[Fact]
		public void ViewportFreezeColumnsFreezeInTheLayoutViewportAndForNewViewports()
		{
			// TILEMODE 0 makes a layout current, where the viewport freeze columns act.
			string output = Run(Setup + "SETVAR\nTILEMODE\n0\n", "LAYERS\n", On("MainForm", f =>
			{
				DataGrid grid = Grid(f);
				ClickCell(grid, Row(grid, "Doors"), Column(grid, "ViewportVisibilityCurrent"));
				ClickCell(grid, Row(grid, "Windows"), Column(grid, "ViewportVisibilityDefault"));
				Press(f, "btnOK_");
			}));
			Assert.Contains(" Doors on thawed unlocked color=7 vpfrozen\n", output);
			Assert.Contains(" Windows on thawed unlocked color=7 newvpfrozen\n", output);
			Assert.Contains(" Walls on thawed unlocked color=7\n", output);
			// A viewport freeze leaves the layer thawed everywhere else.
			Assert.False(Layer("Doors").IsFrozen);
		}

		[Fact]
		public void FiltersShowTheirLayersAndAreKeptInTheDrawing()
		{
			string[] byName = null, inverted = null, searched = null, grouped = null;
			// ALL and then an empty line answer the object selection that adding layers to a group
			// reads; the only object is Setup's point on Walls.
			Run("ALL\n\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// The new filter opens the FilterEditor, whose step below sets the name
					// criterion W*; byName is read once the editor has closed.
					Click(f, "ID_MENUITEM_TREECTX_NEWFILTER_Click");
					byName = Rows(grid);
					((CheckBox)Get(f, "checkBoxInvert_")).Checked = true;
					inverted = Rows(grid);
					((CheckBox)Get(f, "checkBoxInvert_")).Checked = false;
					((TextBox)Get(f, "editQuickFilter_")).Text = "*s";
					// The quick filter narrows the W* filter still selected, so Doors, which also
					// ends in s, stays out.
					searched = Rows(grid);
					((TextBox)Get(f, "editQuickFilter_")).Text = "";
					ToolBar tree = (ToolBar)Get(f, "tbTree_");
					Call(f, "OnToolbarButtonClick", tree, new ToolBarButtonClickEventArgs((ToolBarButton)Get(f, "tbbtnNewGroup_")));
					Click(f, "ID_MENUITEM_TREECTX_SELECTLAYERS_ADD_Click");
					grouped = Rows(grid);
					((CheckBox)Get(f, "checkBoxApplyToToolbars_")).Checked = true;
					Press(f, "btnOK_");
				}),
				On("FilterEditor", fe =>
				{
					DataGrid filter = Grid(fe, "gridFilter_");
					ClickCell(filter, 0, Column(filter, "Name"));
					((DataGridTextBoxColumn)((DataGridTableStyle)Get(filter, "TableStyle")).GridColumnStyles["Name"]).TextBox.Text = "W*";
					Press(fe, "btnOK_");
				}));
			Assert.Equal(new[] { "Walls", "Windows" }, byName);
			Assert.Equal(new[] { "0", "Defpoints", "Doors" }, inverted);
			Assert.Equal(new[] { "Walls", "Windows" }, searched);
			Assert.Equal(new[] { "Walls" }, grouped);
			Assert.True(Autodesk.AutoCAD.Internal.LayerUtilities.ApplyLayerFilterToToolbar);
			Autodesk.AutoCAD.LayerManager.LayerFilterTree filters = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.LayerFilters;
			Autodesk.AutoCAD.LayerManager.LayerFilter[] top = filters.Root.NestedFilters.Cast<Autodesk.AutoCAD.LayerManager.LayerFilter>().ToArray();
			// Both filters are saved in the drawing's filter tree, and the group stays current.
			Assert.Equal("NAME==\"W*\"", top.Single(x => x.Name == "Properties Filter1").FilterExpression);
			Autodesk.AutoCAD.LayerManager.LayerGroup group = (Autodesk.AutoCAD.LayerManager.LayerGroup)top.Single(x => x.Name == "Group Filter1");
			Assert.Equal(new[] { Layer("Walls").ObjectId }, group.LayerIds.Cast<ObjectId>().ToArray());
			Assert.Equal("Group Filter1", filters.Current.Name);
		}

		[Fact]
		public void ReplaceLayersOfANewGroupTakesTheLayersOfThePickedObjects()
		{
			string[] grouped = null;
			Run("ALL\n\n",
				On("MainForm", f =>
				{
					ToolBar tree = (ToolBar)Get(f, "tbTree_");
					Call(f, "OnToolbarButtonClick", tree, new ToolBarButtonClickEventArgs((ToolBarButton)Get(f, "tbbtnNewGroup_")));
					// Replace fills the new group with the layers of the objects the after script
					// picks.
					Click(f, "ID_MENUITEM_TREECTX_SELECTLAYERS_REPLACE_Click");
					grouped = Rows(Grid(f));
					Press(f, "btnOK_");
				}));
			Assert.Equal(new[] { "Walls" }, grouped);
			Autodesk.AutoCAD.LayerManager.LayerFilterTree filters = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.LayerFilters;
			Autodesk.AutoCAD.LayerManager.LayerGroup group = (Autodesk.AutoCAD.LayerManager.LayerGroup)filters.Root.NestedFilters.Cast<Autodesk.AutoCAD.LayerManager.LayerFilter>().Single(x => x.Name == "Group Filter1");
			Assert.Equal(new[] { Layer("Walls").ObjectId }, group.LayerIds.Cast<ObjectId>().ToArray());
		}

		[Fact]
		public void LayerFiltersOfADrawingWithMoreLayersThanFiltersAreKept()
		{
			// 120 more layers and 101 entries in the layer table's ACLYDICTIONARY: fewer filters
			// than layers, so the manager keeps them.
			ObjectId filterDict = ObjectId.Null;
			string layers = string.Concat(Enumerable.Range(0, 120).Select(i => "LAYERNEW\nL" + i + "\n"));
			// prepare runs before the setup script, so the 101 entries exist before the setup's
			// layers are made.
			Run(Setup + layers, db =>
			{
				using (Transaction t = db.TransactionManager.StartTransaction())
				{
					LayerTable table = (LayerTable)t.GetObject(db.LayerTableId, OpenMode.ForWrite);
					table.CreateExtensionDictionary();
					DBDictionary ext = (DBDictionary)t.GetObject(table.ExtensionDictionary, OpenMode.ForWrite);
					DBDictionary filters = new DBDictionary();
					filterDict = ext.SetAt("ACLYDICTIONARY", filters);
					t.AddNewlyCreatedDBObject(filters, true);
					for (int i = 0; i < 101; i++)
					{
						DBDictionary entry = new DBDictionary();
						filters.SetAt("F" + i, entry);
						t.AddNewlyCreatedDBObject(entry, true);
					}
					t.Commit();
				}
			}, "",
				On("MainForm", f => Press(f, "btnOK_")));
			// The same dictionary object must still be there after OK, not one rebuilt under that
			// name.
			Database drawing = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
			using (Transaction t = drawing.TransactionManager.StartTransaction())
			{
				LayerTable table = (LayerTable)t.GetObject(drawing.LayerTableId, OpenMode.ForRead);
				DBDictionary ext = (DBDictionary)t.GetObject(table.ExtensionDictionary, OpenMode.ForRead);
				Assert.True(ext.Contains("ACLYDICTIONARY"));
				Assert.Equal(filterDict, ext.GetAt("ACLYDICTIONARY"));
			}
		}

		[Fact]
		public void AnEmptyListShowsEmptyAndTheManagerGoesOn()
		{
			string[] inverted = null, searched = null, back = null;
			// makeCurrent starts true, so the check fails unless the step found the item disabled.
			bool makeCurrent = true;
			// Inverted "All"; a click in the search box (its prompt is cleared, an empty quick
			// filter, then "*"); a quick filter that matches nothing; then all layers again, one of
			// them deleted.
			string output = Run("LAYERS\n",
				On("MainForm", f => ((CheckBox)Get(f, "checkBoxInvert_")).Checked = true),
				On("MainForm", f =>
				{
					// Each change is its own step, so the form handles it on the message loop
					// before the next step reads the grid.
					inverted = Rows(Grid(f));
					makeCurrent = ((MenuItem)Get(f, "ID_MENUITEM_LISTCTX_MAKECURRENT")).Enabled;
					((CheckBox)Get(f, "checkBoxInvert_")).Checked = false;
					f.ActiveControl = (TextBox)Get(f, "editQuickFilter_");
				}),
				On("MainForm", f => ((TextBox)Get(f, "editQuickFilter_")).Text = "Zz*"),
				On("MainForm", f =>
				{
					searched = Rows(Grid(f));
					((TextBox)Get(f, "editQuickFilter_")).Text = "*";
				}),
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					back = Rows(grid);
					// After the empty lists the manager still selects and deletes, and OK removes
					// Doors.
					Select(grid, "Doors");
					Click(f, "ID_MENUITEM_LISTCTX_DELETELAYER_Click");
					Press(f, "btnOK_");
				}));
			Assert.Empty(inverted);
			Assert.False(makeCurrent);
			Assert.Empty(searched);
			Assert.Equal(new[] { "0", "Defpoints", "Doors", "Walls", "Windows" }, back);
			Assert.DoesNotContain(" Doors ", output);
		}

		[Fact]
		public void NewLayerOnAnEmptyListIsMadeAndShown()
		{
			string[] rows = null;
			string output = Run("LAYERS\n",
				On("MainForm", f => ((CheckBox)Get(f, "checkBoxInvert_")).Checked = true),
				On("MainForm", f =>
				{
					// The inverted All filter hides every layer, yet the new row, still named
					// Layer1, is shown so it can be named.
					Click(f, "ID_MENUITEM_LISTCTX_NEWLAYER_Click");
					rows = Rows(Grid(f));
					Type(Grid(f), "Name", "Stairs");
					Press(f, "btnOK_");
				}));
			Assert.Equal(new[] { "Layer1" }, rows);
			Assert.Contains(" Stairs on thawed unlocked", output);
		}

		[Fact]
		public void HeaderClicksSortTheListAndTheOrderIsKeptForTheNextRun()
		{
			string[] byName = null, byOn = null, reopened = null;
			// Setup turns Doors off; the after script's `layer` opens the manager again, where the
			// second MainForm step runs.
			Run(Setup + "LAYERSET\nDoors\nOff\n", "layer\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// The list opens sorted by name, so the first click on Name reverses it.
					ClickHeader(grid, "Name");
					byName = Rows(grid);
					// Sorting by IsOn puts Doors, the only layer off, first.
					ClickHeader(grid, "IsOn");
					byOn = Rows(grid);
					ClickHeader(grid, "Name");
					Press(f, "btnOK_");
				}),
				On("MainForm", f =>
				{
					reopened = Rows(Grid(f));
					Press(f, "btnCancel_");
				}));
			Assert.Equal(new[] { "Windows", "Walls", "Doors", "Defpoints", "0" }, byName);
			Assert.Equal("Doors", byOn[0]);
			Assert.Equal(new[] { "0", "Defpoints", "Doors", "Walls", "Windows" }, reopened);
		}

		[Fact]
		public void LayerStatesAreSavedAndRestoredThroughTheHostDialogs()
		{
			string[] offAfterRestore = null;
			string output = Run("LAYERS\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// Walls off is saved as a state through the host's LayerStateForm, then Walls
					// goes on and Doors off before the state is restored.
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "IsOn"));
					Click(f, "ID_MENUITEM_LISTCTX_SAVELAYERSTATES_Click");
					ClickCell(grid, Row(grid, "Walls"), Column(grid, "IsOn"));
					ClickCell(grid, Row(grid, "Doors"), Column(grid, "IsOn"));
					Click(f, "ID_MENUITEM_LISTCTX_LAYERSTATEMANAGER_Click");
					// Reads IsOn from the grid's bound items: only Walls is off after the restore,
					// so Doors was turned back on too.
					offAfterRestore = Rows(grid).Where(n => !(bool)Get(((CurrencyManager)Get(grid, "ListManager")).List[Row(grid, n)], "IsOn")).ToArray();
					Press(f, "btnOK_");
				}),
				On("LayerStateForm", s =>
				{
					s.Controls.Find("name", false)[0].Text = "Walls off";
					s.DialogResult = DialogResult.OK;
				}),
				On("LayerStateForm", s =>
				{
					((ListBox)s.Controls.Find("list", false)[0]).SelectedItem = "Walls off";
					((Button)s.Controls.Find("restore", false)[0]).PerformClick();
				}));
			Assert.Equal(new[] { "Walls" }, offAfterRestore);
			Assert.Contains(" Walls off thawed", output);
			Assert.Contains(" Doors on thawed", output);
		}

		[Fact]
		public void DialogSettingsAreKeptThroughTheHostConfiguration()
		{
			int width = 0;
			bool usage = false, treeBefore = false, tree = false;
			// The after script's `layer` reopens the manager, whose step reads what the first
			// dialog left in the host configuration.
			Run("layer\n",
				On("MainForm", f =>
				{
					DataGrid grid = Grid(f);
					// The tree flag is read before the toggle, so the check holds whichever way it
					// starts.
					treeBefore = (bool)Get(f, "showFilterTree_");
					((DataGridTableStyle)Get(grid, "TableStyle")).GridColumnStyles["Name"].Width = 222;
					((CheckBox)Get(f, "checkBoxLayerUsage_")).Checked = true;
					Click(f, "ID_MENUITEM_LISTCTX_SHOWFILTERTREE_Click");
					Press(f, "btnOK_");
				}),
				On("MainForm", f =>
				{
					width = ((DataGridTableStyle)Get(Grid(f), "TableStyle")).GridColumnStyles["Name"].Width;
					usage = ((CheckBox)Get(f, "checkBoxLayerUsage_")).Checked;
					tree = (bool)Get(f, "showFilterTree_");
					Press(f, "btnCancel_");
				}));
			Assert.Equal(222, width);
			Assert.True(usage);
			Assert.Equal(!treeBefore, tree);
		}

		[Fact]
		public void CancelDropsTheChangesThatApplyHasNotKept()
		{
			bool applyOff = false;
			string output = Run("LAYERS\n", On("MainForm", f =>
			{
				DataGrid grid = Grid(f);
				// Apply writes Walls off into the drawing at once, as applyOff, read with the
				// dialog still open, shows.
				ClickCell(grid, Row(grid, "Walls"), Column(grid, "IsOn"));
				Press(f, "btnApply_");
				applyOff = Layer("Walls").IsOff;
				// The lock on Doors and the new layer come after Apply, so Cancel drops both.
				ClickCell(grid, Row(grid, "Doors"), Column(grid, "IsLocked"));
				Click(f, "ID_MENUITEM_LISTCTX_NEWLAYER_Click");
				Type(grid, "Name", "Stairs");
				Press(f, "btnCancel_");
			}));
			Assert.True(applyOff);
			Assert.Contains(" Walls off thawed", output);
			Assert.Contains(" Doors on thawed unlocked", output);
			Assert.DoesNotContain("Stairs", output.Substring(output.LastIndexOf("Command: LAYERS")));
		}
	}
}
