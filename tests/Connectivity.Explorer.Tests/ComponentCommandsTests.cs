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
// products of the folder JobsTests adds (its constructor adds them when they aren't there).
public class ComponentCommandsTests : IClassFixture<Vault>
{
	private readonly Vault m_vault;

	public ComponentCommandsTests(Vault vault)
	{
		m_vault = vault;
		new JobsTests(vault);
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
		});
	}
}
