using System;
using System.Linq;
using System.Windows.Forms;
using Connectivity.Explorer;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using DevExpress.XtraTreeList;
using Xunit;
using Vault = Connectivity.Tests.Vault;

// More of a component's commands as a person runs them from the main window's Actions menu, on the
// products of the folder JobsTests adds.
// (One class with JobsTests: the same server and vault, as the client signs in to one at a time.)
public partial class JobsTests
{
	// Signs in, opens the main window on the Products view of $/Components and runs the job.
	private void InProducts(Action<ExplorerForm, TreeList, Boxes> job)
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
					job(form, Find<TreeList>((Control)views.GetActiveControl()), boxes);
				}
				finally
				{
					views.CaptionBar.SelectedView = "Files";
					form.Close();
					form.Dispose();
					Console.WriteLine("boxes: " + string.Join(" | ", boxes.Texts));
				}
			}
		});
	}

	[Fact]
	public void GoToAComponentsFolder()
	{
		InProducts((form, tree, boxes) =>
		{
			// Select the part, then pick its folder in the dialog: the navigation tree goes there.
			tree.SelectedNode = tree.Nodes[0].Nodes[0];
			Assert.True(Command(form, "Go To Folder...").Enabled);
			string[] folders = null;
			boxes.Answer = dialog =>
			{
				folders = dialog.Controls.OfType<ListBox>().Single().Items.Cast<string>().ToArray();
				((ShowFoldersDialog)dialog).GoTo();
				return true;
			};
			Command(form, "Go To Folder...").PerformClick();
			Assert.Equal(new[] { "$/Components" }, folders);
			Assert.Equal("Components", form.NavigationControl.Tree.SelectedNode.Text);
			Assert.Single(boxes.Texts);

			// From the part's own view (a double-click on it), by its BOM's context menu: the
			// folder, selected already, shows its views again.
			typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(tree, new object[] { new TreeNodeMouseClickEventArgs(tree.Nodes[0].Nodes[0], MouseButtons.Left, 2, 0, 0) });
			TabControl tabs = Find<TabControl>(form.ViewControl.Control);
			tabs.SelectedIndex = 1;
			TreeList bom = Find<TreeList>(tabs.TabPages[1]);
			bom.SelectedNode = bom.Nodes[0];
			form.BuildContextMenu(form.ViewControl.SelectionSet).Items.OfType<ToolStripMenuItem>().Single(i => i.Text == "Go To Folder...").PerformClick();
			tabs.SelectedIndex = 0;
			Assert.IsType<MultiViewControl>(form.ViewControl);
			Assert.Equal(2, boxes.Texts.Count);
		});
	}

	// Presses a dialog's button (by its text), as a person would.
	private static bool Press(Form dialog, string text)
	{
		Button button = Controls(dialog).OfType<Button>().FirstOrDefault(b => b.Text == text);
		if (button == null)
			return false;
		button.PerformClick();
		return true;
	}

	private static System.Collections.Generic.IEnumerable<Control> Controls(Control parent)
	{
		foreach (Control child in parent.Controls)
		{
			yield return child;
			foreach (Control grandChild in Controls(child))
				yield return grandChild;
		}
	}

	[Fact]
	public void CheckAComponentOutThenInWhichItsFileTypeRefuses()
	{
		InProducts((form, tree, boxes) =>
		{
			tree.SelectedNode = tree.Nodes[0];
			// Not checked out yet: nothing to check in.
			Assert.False(Command(form, "Check In...").Enabled);
			long version = m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam").FileVersion.VersionNumber;
			Command(form, "Check Out").PerformClick();
			Connectivity.Services.Document.File before = m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam");
			Assert.True(before.CheckedOut, "checked out");
			try
			{
				// The assembly's validator (3D CAD host files are checked in from their application)
				// refuses it after the dialog's OK: it stays checked out, no new version.
				tree.SelectedNode = tree.Nodes[0];
				Assert.True(Command(form, "Check In...").Enabled, "check in enabled");
				boxes.Answer = dialog => dialog is CheckInExtForm && Press(dialog, "OK");
				Command(form, "Check In...").PerformClick();
				Connectivity.Services.Document.File after = m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam");
				Assert.True(after.CheckedOut);
				Assert.Equal(version + 1, after.FileVersion.VersionNumber);
				Assert.Equal(2, boxes.Texts.Count);
				Assert.Contains("must be checked in from that application", boxes.Texts[1]);
			}
			finally
			{
				m_vault.Service.FileServices.FindFilebyPath("$/Components/Frame.iam").UndoCheckout(null);
			}
		});
	}

	[Fact]
	public void AShortcutToAComponentIsListedThenOpensItsView()
	{
		InProducts((form, tree, boxes) =>
		{
			int count = ExplorerApp.ShortcutMgr.Shortcuts.Count;
			tree.SelectedNode = tree.Nodes[0];
			Command(form, "Create Shortcut").PerformClick();
			Assert.Equal(count + 1, ExplorerApp.ShortcutMgr.Shortcuts.Count);
			Connectivity.Explorer.Framework.ShortcutMgr.Shortcut shortcut = (Connectivity.Explorer.Framework.ShortcutMgr.Shortcut)ExplorerApp.ShortcutMgr.Shortcuts[count];
			Assert.Equal("Frame", shortcut.Name);
			Assert.StartsWith("componentpath:", shortcut.Uri);
			// Listed in the navigation at once, with the image its object type's resolver gives.
			ListViewItem item = form.NavigationControl.Shortcuts.Items[count];
			Assert.Equal("Frame", item.Text);
			Assert.Equal(Connectivity.Application.VaultBase.VaultImages.GetImageIndex(Connectivity.Application.VaultBase.VaultImages.ImageIds16.Dotnet), item.ImageIndex);
			Assert.Empty(boxes.Texts);
		});
		// The next start (nothing kept in memory) reads the shortcuts back; a click shows the component's view.
		ExplorerApp.ShortcutMgr.Reset(false);
		InProducts((form, tree, boxes) =>
		{
			ListViewItem item = form.NavigationControl.Shortcuts.Items.Cast<ListViewItem>().Last();
			Assert.Equal("Frame", item.Text);
			typeof(Control).GetMethod("OnMouseClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
				.Invoke(form.NavigationControl.Shortcuts, new object[] { new MouseEventArgs(MouseButtons.Left, 1, item.Bounds.X + 2, item.Bounds.Y + 2, 0) });
			Assert.Same(ExplorerApp.Application.ExplorerTypeManager[typeof(ProductComponent)].ViewProvider.Control, form.ViewControl);
			Control general = Find<TabControl>(form.ViewControl.Control).TabPages[0];
			Assert.Equal("Frame.iam", ((System.Data.DataView)((DevExpress.XtraGrid.GridControl)general.Controls.Find("m_assocFilesGridControl", true).Single()).DataSource)[0]["0!84f067ca-dcfb-4864-b2bd-7a5671bf553a!nvarchar"]);
			Assert.Empty(boxes.Texts);
		});
	}

	[Fact]
	public void AComponentsMultipleDefinitions()
	{
		InProducts((form, tree, boxes) =>
		{
			// The dialog lists the component's definitions in its grid.
			int rows = -1;
			boxes.Answer = dialog => { rows = Controls(dialog).OfType<DevExpress.XtraGrid.GridControl>().Single().Rows.Count; return false; };
			tree.SelectedNode = tree.Nodes[0].Nodes[0];
			Command(form, "Multiple Definitions...").PerformClick();
			Assert.Single(boxes.Texts);
			// A part is its own definition: it has no other ones, and the grid is empty.
			Assert.Equal(0, ((ProductComponent)tree.Nodes[0].Nodes[0].Tag).NumComponentDefinitions);
			Assert.Equal(0, rows);
		});
	}
}
