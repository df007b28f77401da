using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using Connectivity.Explorer;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Services.Document;
using DevExpress.XtraTreeList;
using Xunit;
using Vault = Connectivity.Tests.Vault;

// The client's jobs as a person does them in the main window, against a server of its own holding a
// folder with a part and an assembly (its BOM names the part) added through the document service.
public partial class JobsTests : IClassFixture<Vault>
{
	private readonly Vault m_vault;

	public JobsTests(Vault vault)
	{
		m_vault = vault;
		if (vault.Service.FolderServices.FolderPathExists("$/Components"))
			return;
		Connectivity.Services.Document.Folder folder = vault.NewFolder("Components");
		Connectivity.Services.Document.File pin = vault.AddFile(folder, "Pin.ipt", "pin");
		// A BOM's external reference and a dependency name the part's version (File.Id is its master).
		long pinVersion = pin.FileVersion.Id;
		vault.AddFile(folder, "Frame.iam", "frame", new[] { pinVersion }, Frame(pinVersion));
	}

	private static BOMData Frame(long partVersionId)
	{
		BOMData bom = new BOMData();
		bom.GetBom().CompArray = new[] { Comp(1, "Frame", ComponentTypeEnum.Assembly, -1), Comp(2, "Pin", ComponentTypeEnum.Part, partVersionId) };
		bom.AddInstance(1, 2, 2);
		bom.AddStructuredScheme(1);
		return bom;
	}

	private static BOMComp Comp(long id, string name, ComponentTypeEnum type, long xref)
	{
		BOMComp comp = new BOMComp();
		comp.Id = id;
		comp.Name = name;
		comp.UniqueId = Guid.NewGuid().ToString();
		comp.CompTyp = type;
		comp.BaseUOM = "Each";
		comp.BaseQty = 1;
		comp.BOMStruct = BOMStructureEnum.Normal;
		comp.XRefTyp = xref > 0 ? XRefTypeEnum.External : XRefTypeEnum.Internal;
		comp.XRefId = xref;
		return comp;
	}

	private static T Find<T>(Control parent) where T : Control
	{
		foreach (Control child in parent.Controls)
		{
			if (child is T && child.Visible)
				return (T)child;
			T found = Find<T>(child);
			if (found != null)
				return found;
		}
		return null;
	}

	private static ToolStripMenuItem Command(ExplorerForm form, string caption)
	{
		return form.ActionsMenu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => i.Text == caption);
	}

	[Fact]
	public void BrowseTheVaultsFoldersAFoldersFilesAndAFilesGeneralTab()
	{
		Ui.Run(() =>
		{
			using (Boxes boxes = new Boxes())
			{
				ExplorerStart start = StartTests.Start();
				Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
				ExplorerForm form = start.CreateMainWindow();
				form.Show();
				try
				{
					TreeNode root = form.NavigationControl.Tree.Nodes[0];
					Assert.Equal("$", root.Text);
					form.NavigationControl.Tree.SelectedNode = root.Nodes.Cast<TreeNode>().Single(n => n.Text == "Components");
					FolderViewControl files = (FolderViewControl)((MultiViewControl)form.ViewControl).GetActiveControl();
					Assert.Equal(new[] { "Frame.iam", "Pin.ipt" }, Enumerable.Range(0, files.Grid.Rows.Count).Select(r => files.Grid.Rows[r].Cells[1].Value.ToString()).OrderBy(n => n).ToArray());
					Assert.True(files.SelectFile("Pin.ipt"));
					Assert.Equal("Pin.ipt", ((Connectivity.Services.Document.File)form.CurrentSelectionSet.GetSingleSelection()).Name);
					// A name is shown, not typed into.
					files.Grid.CurrentCell = files.Grid.Rows[0].Cells[1];
					Assert.False(files.Grid.BeginEdit(false));

					// The file's General tab lists its properties.
					Assert.Equal("General", files.FileView.Tabs.TabPages[0].Text);
					FileGeneralTabControl general = (FileGeneralTabControl)files.FileView.Tabs.TabPages[0].Controls[0];
					Assert.True(Find<DevExpress.XtraGrid.GridControl>(general).Rows.Count > 0);

					// A file the folder doesn't hold (a harmless mistake): nothing is selected.
					Assert.False(files.SelectFile("Missing.ipt"));
				}
				finally
				{
					form.Close();
					form.Dispose();
				}
				Assert.Empty(boxes.Texts);
			}
		});
	}

	[Fact]
	public void ProductsOfAFolderThenCheckAComponentOutAndBack()
	{
		Ui.Run(() =>
		{
			using (Boxes boxes = new Boxes())
			{
			ExplorerStart start = StartTests.Start();
			Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
			ExplorerForm form = start.CreateMainWindow();
			form.Show();
			try
			{
				// The vault's folder tree: the root and its folder.
				TreeNode root = form.NavigationControl.Tree.Nodes[0];
				Assert.Equal("$", root.Text);
				TreeNode components = root.Nodes.Cast<TreeNode>().Single(n => n.Text == "Components");
				form.NavigationControl.Tree.SelectedNode = components;

				// The folder's files, and a file's General tab.
				MultiViewControl views = (MultiViewControl)form.ViewControl;
				FolderViewControl files = (FolderViewControl)views.GetActiveControl();
				Assert.Equal(2, files.Grid.Rows.Count);
				Assert.True(files.SelectFile("Frame.iam"));
				Assert.Equal("Frame.iam", ((Connectivity.Services.Document.File)form.CurrentSelectionSet.GetSingleSelection()).Name);

				// The products of the folder: the assembly with its part.
				views.CaptionBar.SelectedView = "Products";
				ProductViewControl products = (ProductViewControl)views.GetActiveControl();
				TreeList tree = Find<TreeList>(products);
				Assert.Equal(1, tree.Nodes.Count);
				Assert.StartsWith("Frame", tree.Nodes[0].Text);
				Assert.Single(tree.Nodes[0].Nodes.Cast<TreeNode>());

				// Select the assembly: the component commands follow the selection.
				tree.SelectedNode = tree.Nodes[0];
				ProductComponent frame = (ProductComponent)form.CurrentSelectionSet.GetSingleSelection();
				Assert.Equal("Frame", frame.Name);
				Assert.True(Command(form, "Check Out").Enabled);
				Command(form, "Check Out").PerformClick();
				Assert.True(m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam").CheckedOut);

				tree.SelectedNode = tree.Nodes[0];
				Assert.True(Command(form, "Undo Check Out").Enabled);
				Command(form, "Undo Check Out").PerformClick();
				Assert.False(m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam").CheckedOut);
			}
			finally
			{
				// The object types' views outlive the window: leave the files view chosen.
				((MultiViewControl)form.ViewControl).CaptionBar.SelectedView = "Files";
				form.Close();
				form.Dispose();
				Console.WriteLine("boxes: " + string.Join(" | ", boxes.Texts));
			}
			Assert.Empty(boxes.Texts);
			}
		});
	}

	[Fact]
	public void AComponentsGeneralBomAndWhereUsedTabs()
	{
		Ui.Run(() =>
		{
			using (Boxes boxes = new Boxes())
			{
				ExplorerStart start = StartTests.Start();
				Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
				ExplorerForm form = start.CreateMainWindow();
				form.Show();
				MultiViewControl views = (MultiViewControl)form.ViewControl;
				try
				{
					form.NavigationControl.Tree.SelectedNode = form.NavigationControl.Tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == "Components");
					views.CaptionBar.SelectedView = "Products";
					TreeList tree = Find<TreeList>((Control)views.GetActiveControl());
					TreeNode pinNode = tree.Nodes[0].Nodes[0];
					ProductComponent pin = (ProductComponent)pinNode.Tag;
					ProductComponent frame = (ProductComponent)tree.Nodes[0].Tag;

					// A double-click on the part opens the component's view in the main window: its tabs.
					typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
						.Invoke(tree, new object[] { new TreeNodeMouseClickEventArgs(pinNode, MouseButtons.Left, 2, 0, 0) });
					IExplorerControl view = form.ViewControl;
					Assert.Same(ExplorerApp.Application.ExplorerTypeManager[typeof(ProductComponent)].ViewProvider.Control, view);
					{
						TabControl tabs = Find<TabControl>(view.Control);
						Assert.Equal(4, tabs.TabPages.Count);
						// General: the part's properties.
						Assert.True(Find<DevExpress.XtraGrid.GridControl>(tabs.TabPages[0]).Rows.Count > 0);
						// Its associated file: the server's values of the version (client file name) and its association type.
						System.Data.DataRowView file = ((System.Data.DataView)((DevExpress.XtraGrid.GridControl)tabs.TabPages[0].Controls.Find("m_assocFilesGridControl", true).Single()).DataSource)[0];
						Assert.Equal("Pin.ipt", file["0!84f067ca-dcfb-4864-b2bd-7a5671bf553a!nvarchar"]);
						Assert.Equal("Link", file["AssociationType!16C9137B-C309-48e6-8A65-9B0D60628232!image"]);
						// Where used: the part, and under it the assembly that uses it.
						tabs.SelectedIndex = 2;
						TreeList whereUsed = Find<TreeList>(tabs.TabPages[2]);
						Assert.StartsWith("Pin", whereUsed.Nodes[0].Text);
						Assert.StartsWith("Frame", Assert.Single(whereUsed.Nodes[0].Nodes.Cast<TreeNode>()).Text);
						// BOM of the assembly: its part; the part's own BOM holds no children.
						view.Activate(frame);
						tabs.SelectedIndex = 1;
						TreeList bom = Find<TreeList>(tabs.TabPages[1]);
						Assert.Contains(bom.Nodes.Cast<TreeNode>().SelectMany(n => n.Nodes.Cast<TreeNode>()), n => n.Text.StartsWith("Pin"));
						// View: the file's name under an empty heading.
						tabs.SelectedIndex = 3;
						Assert.Equal("", tabs.TabPages[3].Controls.Find("m_fileNamelabel", true).Single().Text);
						Assert.Equal("Frame.iam", tabs.TabPages[3].Controls.Find("m_viewerFileNameLabel", true).Single().Text);
						tabs.SelectedIndex = 0;
					}
					// A click on the navigation's folder goes back to its views.
					typeof(TreeView).GetMethod("OnNodeMouseClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
						.Invoke(form.NavigationControl.Tree, new object[] { new TreeNodeMouseClickEventArgs(form.NavigationControl.Tree.SelectedNode, MouseButtons.Left, 1, 0, 0) });
					Assert.Same(views, form.ViewControl);
				}
				finally
				{
					views.CaptionBar.SelectedView = "Files";
					form.Close();
					form.Dispose();
					Console.WriteLine("boxes: " + string.Join(" | ", boxes.Texts));
				}
				Assert.Empty(boxes.Texts);
			}
		});
	}
}
