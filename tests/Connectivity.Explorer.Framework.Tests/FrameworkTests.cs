/*
 * Exercises framework pieces with no server behind them. It covers the order in which
 * ExtHandlerManager returns handlers, menu commands that follow the navigation selection and raise
 * DataChange, the tree driver showing a property provider's values and reporting the selection,
 * and wizard page navigation. Small private classes implement the framework interfaces with fixed
 * answers and count their calls. Tests that show forms run inside Ui.Run.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using DevExpress.XtraTreeList;
using Xunit;

public class FrameworkTests
{
	/// <summary>
	/// Counts RefreshState calls, so a test can see when the framework refreshes an object after a
	/// change.
	/// </summary>
	private class Item : IExplorerObject
	{
		public Item(string name) { Name = name; }
		public string Name { get; private set; }
		public int Refreshed;
		public int GetImageIndex(ImageType type) { return 0; }
		public void RefreshState() { Refreshed++; }
	}

	/// <summary>
	/// Enabled only when a selection set exists and its single selection is an Item. Executing it
	/// reports that object as updated through the context's change list, which reaches the test as
	/// a DataChange event and a refresh.
	/// </summary>
	private class Command : ExplorerCommand
	{
		public int Executed;
		public override void OnUpdate(ExplorerCommandContext context, ref CommandState state)
		{
			state.Visible = true;
			state.Enabled = context.CurrentSelectionSet != null && context.CurrentSelectionSet.GetSingleSelection() is Item;
		}
		public override void OnExecute(ExplorerCommandContext context)
		{
			Executed++;
			context.ChangeList.OnUpdate(context.CurrentSelectionSet.GetSingleSelection(), true);
		}
	}

	/// <summary>
	/// Registers Item with the type manager. Its tree node provider returns the same Children list
	/// for any parent, and most other providers are null.
	/// </summary>
	private class ItemType : IExplorerObjectType
	{
		public CommandMenu Menu = new CommandMenu("Item");
		public IList Children = new ArrayList();
		private class Nodes : ITreenodeProvider
		{
			public IList List;
			public IList GetChildren(IExplorerObject parent) { return List; }
		}
		public override ISearchProvider SearchProvider { get { return null; } }
		/// <summary>
		/// A new provider is built on each get, but each one shares Children, so items added after
		/// registration still show.
		/// </summary>
		public override ITreenodeProvider TreenodeProvider { get { Nodes n = new Nodes(); n.List = Children; return n; } }
		public override IViewProvider ViewProvider { get { return null; } }
		public override CommandMenu CommandMenu { get { return Menu; } }
		public override ICommandProvider CommandProvider { get { return null; } }
		public override IObjectResolver ObjectResolver { get { return null; } }
		public override int DefaultIconIndex { get { return 0; } }
		public override Type Type { get { return typeof(Item); } }
		public override string Typename { get { return "Item"; } }
	}

	/// <summary>
	/// Serves two columns for Item. The same key strings are used for the definitions, the grid
	/// state's columns and the value tables, so all three must match exactly.
	/// </summary>
	private class Provider : PropertyProvider, PropertyProvider.IPropertyDefinitionProvider, PropertyProvider.IPropertyValueProvider
	{
		public class State : GridState
		{
			public override void Reset() { base.Reset(); Columns.Add("Name!1!x!string"); Columns.Add("Size!2!x!int"); }
		}
		public Provider() : base(typeof(Item)) { DefinitionProvider = this; ValueProvider = this; }
		public PropertyDefinitions LoadDefinitions()
		{
			PropertyDefinitions defs = new PropertyDefinitions();
			defs.Add(new PropertyDefinition(1, "Name!1!x!string", "Name", "string"));
			defs.Add(new PropertyDefinition(2, "Size!2!x!int", "Size", "int"));
			return defs;
		}
		public PropertyDefinitions LoadDefinitions(PropertyDefinition.PropertyDefinitionSource source) { return LoadDefinitions(); }
		public IList<PropertyDefinition> AddUserDefinedDefinitions(IList<PropertyDefinition> defs) { return defs; }
		public void UpdateUserDefinedDefinition(PropertyDefinition def) { }
		public void DeleteUserDefinedDefinitions(IEnumerable<PropertyDefinition> defs) { }
		public IEnumerable<PropertyConstraint> LoadConstraints() { return null; }
		public PropertyConstraint AddConstraint(PropertyDefinition def, PropertyConstraint c) { return c; }
		public void UpdateConstraint(PropertyDefinition def, PropertyConstraint c) { }
		public void DeleteConstraint(PropertyDefinition def, PropertyConstraint c) { }
		/// <summary>
		/// Only the Size column gets a suffix: "assembly" has length 8, shown as "8 KB"; null
		/// leaves other cells as they are.
		/// </summary>
		public string GetCellTextOverride(IExplorerObject o, PropertyDefinition d, string text, object value) { return d.Id == 2 ? text + " KB" : null; }
		public string GetDataTip(IExplorerObject o, PropertyDefinition d, object v, string s) { return s; }
		public void GetPropertyValues(BackgroundWorker worker, PropertyRetrievalArguments args) { }
		public PropertyRetrievalValues GetPropertyValues(PropertyRetrievalArguments args) { return null; }
		public void GetExplorerObjectProperties(IEnumerable objects, IEnumerable properties, Hashtable results)
		{
			foreach (Item item in objects)
			{
				Hashtable values = new Hashtable();
				values["Name!1!x!string"] = item.Name;
				// The size is the name's length.
				values["Size!2!x!int"] = item.Name.Length;
				results[item] = values;
			}
		}
		public Image GetPropertyHeaderImage(PropertyDefinition d) { return null; }
		public Type GetPersistentGridStateType(string context) { return typeof(State); }
		public IPropertyEditor PropertyEditor { get { return null; } set { } }
	}

	[Fact]
	public void HandlersComePreferredFirstAndTheDefaultLast()
	{
		ExtHandlerManager manager = new ExtHandlerManager();
		// The first handler answers for .dwg, the second answers for .ipt and .dwg but returns
		// null except for the viewlauncher command, and the third is registered for every file and
		// throws.
		manager.Register(new[] { ".dwg" }, (c, f, k) => "acad:" + c);
		manager.Register(new[] { ".ipt", ".dwg" }, (c, f, k) => c == "document.viewlauncher" ? "inventor" : null);
		manager.Register(new string[0], (c, f, k) => { throw new DllNotFoundException("host library"); });
		manager.SetDefault(c => "default");

		// For a.dwg: acad answers, the second handler's null is dropped, and the default comes
		// last.
		Assert.Equal(new object[] { "acad:document.edit", "default" }, manager.GetCommandHandler("document.edit", "a.dwg", ""));
		// acad isn't registered for .ipt, so only the second handler's answer comes before the
		// default.
		Assert.Equal(new object[] { "inventor", "default" }, manager.GetCommandHandler("document.viewlauncher", "b.ipt", ""));
		// A file no handler prefers: handlers for any file (the throwing one gives nothing), then the default.
		Assert.Equal(new object[] { "default" }, manager.GetCommandHandler("document.commandvalidator", "c.txt", ""));
		// No file: every handler may answer.
		Assert.Equal(new object[] { "acad:document.commandvalidator", "default" }, manager.GetCommandHandler("document.commandvalidator", "", ""));
	}

	[Fact]
	public void CommandsFollowTheNavigationSelectionAndReportTheirChanges()
	{
		Ui.Run(() =>
		{
			ItemType type = new ItemType();
			Command command = new Command();
			type.Menu.Add("Do it", command);
			Item root = new Item("root");
			Item child = new Item("child");
			type.Children.Add(child);
			ExplorerApp.Application.ExplorerTypeManager.Add(type);
			using (ExplorerForm form = new ExplorerForm())
			{
				ExplorerApp.Application.ExplorerForm = form;
				List<DataChangeEventArgs> changes = new List<DataChangeEventArgs>();
				EventHandler<DataChangeEventArgs> onChange = (s, e) => changes.Add(e);
				ExplorerApp.Application.DataChange += onChange;
				// root is an Item and counts as the selection, so the command is already enabled
				// before anything is selected.
				form.NavigationControl.SetRoot(root);
				ToolStripMenuItem item = (ToolStripMenuItem)form.ActionsMenu.DropDownItems[0];
				Assert.Equal("Do it", item.Text);
				Assert.True(item.Enabled);

				Assert.True(form.NavigationControl.Select(child));
				item = (ToolStripMenuItem)form.ActionsMenu.DropDownItems[0];
				item.PerformClick();
				Assert.Equal(1, command.Executed);
				Assert.Equal(1, child.Refreshed);
				Assert.Single(changes);
				// The single change event carries an UpdateItem whose Child is the selected
				// object.
				Assert.Same(child, ((UpdateItem)changes[0].ChangeList.Updates[0]).Child);

				// Execute() works on the main window's selection too.
				command.Execute();
				Assert.Equal(2, child.Refreshed);
				// ExplorerApp.Application is shared across tests, so the handler and the form are
				// removed before leaving.
				ExplorerApp.Application.DataChange -= onChange;
				ExplorerApp.Application.ExplorerForm = null;
			}
		});
	}

	[Fact]
	public void TreeDriverShowsProviderValuesUnderParentsAndFillsTheSelection()
	{
		Ui.Run(() =>
		{
			using (Form form = new Form())
			{
				TreeList tree = new TreeList();
				tree.OptionsSelection.MultiSelect = true;
				form.Controls.Add(tree);
				TreeListDriver driver = new TreeListDriver(tree, "test");
				ExplorerSelectionContainer selection = new ExplorerSelectionContainer();
				driver.SelectionSet = selection;
				driver.SetContext(new Provider(), null, true);
				Item assembly = new Item("assembly");
				Item part = new Item("part");
				// AddObject returns the node's key. Passing it as the parent key nests a node
				// under it, and "" makes a root.
				string key = driver.AddObject(assembly, "", 0);
				driver.AddObject(part, key, 0);
				// part is added twice, giving two nodes under assembly, while GetObjects still
				// counts two distinct objects.
				driver.AddObject(part, key, 0);
				driver.Apply();

				Assert.Equal(1, tree.Nodes.Count);
				// Node text joins the column texts with "  |  ": the Name "assembly" and the Size
				// 8 with its " KB" override.
				Assert.Equal("assembly  |  8 KB", tree.Nodes[0].Text);
				Assert.Equal(2, tree.Nodes[0].Nodes.Count);
				Assert.Equal(2, driver.GetObjects().Count);

				IList<IExplorerObject> reported = null;
				driver.SelectionChanged += (s, objects) => reported = objects;
				// Selecting through the key lookup must update the selection set, raise
				// SelectionChanged and move the focus, all to part.
				driver.SetSelection(driver.GetTreeNodeFromKey(driver.GetTreeKeyFromExplorerObject(part)), null);
				Assert.Same(part, selection.GetSingleSelection());
				Assert.Same(part, reported[0]);
				Assert.Same(part, driver.GetFocusedObject());
			}
		});
	}

	/// <summary>
	/// The wizard builds pages itself from their type, so the counters are static; Allow decides
	/// whether Next moves on.
	/// </summary>
	private class Page : UserControl, WizardDialog.IPage
	{
		public static bool Allow;
		public static int Built;
		public Page(WizardDialog wizard) { Built++; }
		public bool OnNextButtonPressed(WizardDialog workFlow) { return Allow; }
		public bool OnBackButtonPressed(WizardDialog workFlow) { return true; }
	}

	[Fact]
	public void WizardMovesOnlyWhenThePageAgreesAndFinishesAfterTheLast()
	{
		Ui.Run(() =>
		{
			Page.Built = 0;
			using (WizardDialog wizard = new WizardDialog())
			{
				wizard.AddPage("One", typeof(Page));
				wizard.AddPage("Two", typeof(Page));
				// Driven from Shown so the dialog is running. A refused Next stays on page 0, then
				// Next goes 0 to 1, Back returns to 0, Next goes to 1 again, and Next past the
				// last page finishes with OK.
				wizard.Shown += delegate
				{
					Page.Allow = false;
					wizard.GoNext();
					Assert.Equal(0, wizard.CurrentPageIndex);
					Page.Allow = true;
					wizard.GoNext();
					Assert.Equal(1, wizard.CurrentPageIndex);
					wizard.GoBack();
					wizard.GoNext();
					wizard.GoNext();
				};
				Assert.Equal(DialogResult.OK, wizard.ShowDialog());
				// Only two pages are built although page One is visited twice.
				Assert.Equal(2, Page.Built);
			}
		});
	}
}
