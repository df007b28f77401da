using System;
using System.Linq;
using System.Windows.Forms;
using Connectivity.Explorer;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Services.Document;
using DevExpress.XtraTreeList;
using Xunit;

// A component with two definitions: an assembly (Rack) whose BOM holds a virtual component (Bolt,
// no file of its own) and two files whose BOM root carries the bolt's part number.
// (One class with JobsTests: the same server and vault, as the client signs in to one at a time.)
public partial class JobsTests
{
	private void AddStandards()
	{
		if (m_vault.Service.FolderServices.FolderPathExists("$/Standards"))
			return;
		Connectivity.Services.Document.Folder folder = m_vault.NewFolder("Standards");
		foreach (string name in new[] { "Bolt1.ipt", "Bolt2.ipt" })
			m_vault.AddFile(folder, name, name, null, Bom(Comp(1, "Bolt", ComponentTypeEnum.Part, -1)));
		m_vault.AddFile(folder, "Rack.iam", "rack", null, Bom(Comp(1, "Rack", ComponentTypeEnum.Assembly, -1), Comp(2, "Bolt", ComponentTypeEnum.Virtual, -1)));
	}

	private static BOMData Bom(params BOMComp[] comps)
	{
		BOMData bom = new BOMData();
		bom.GetBom().CompArray = comps;
		foreach (BOMComp comp in comps)
			if (comp.Name == "Bolt")
				comp.UniqueId = "BOLT-M8";
		if (comps.Length > 1)
			bom.AddInstance(1, 2, 4);
		bom.AddStructuredScheme(1);
		return bom;
	}

	[Fact]
	public void MultipleDefinitionsListsAComponentsTwoDefinitions()
	{
		AddStandards();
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
					form.NavigationControl.Tree.SelectedNode = form.NavigationControl.Tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == "Standards");
					views.CaptionBar.SelectedView = "Products";
					TreeList tree = Find<TreeList>((Control)views.GetActiveControl());
					TreeNode bolt = tree.Nodes.Cast<TreeNode>().Single(n => n.Text.StartsWith("Rack")).Nodes[0];
					int rows = -1;
					boxes.Answer = dialog => { rows = Controls(dialog).OfType<DevExpress.XtraGrid.GridControl>().Single().Rows.Count; return false; };
					tree.SelectedNode = bolt;
					Command(form, "Multiple Definitions...").PerformClick();
					Assert.Single(boxes.Texts);
					Assert.Equal(2, ((ProductComponent)bolt.Tag).NumComponentDefinitions);
					Assert.Equal(2, rows);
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
	public void PrintAComponentsDefinitions()
	{
		AddStandards();
		InFolder("Standards", (form, files, dialogs) =>
		{
			MultiViewControl views = (MultiViewControl)form.ViewControl;
			views.CaptionBar.SelectedView = "Products";
			try
			{
				// Print in the Multiple Definitions dialog shows the list's print preview (here,
				// without a printer, the platform says so in it).
				TreeList tree = Find<TreeList>((Control)views.GetActiveControl());
				tree.SelectedNode = tree.Nodes.Cast<TreeNode>().Single(n => n.Text.StartsWith("Rack")).Nodes[0];
				PrintPreviewDialog preview = null;
				dialogs.Answer = dialog =>
				{
					if (dialog is MultiDefinitionsForm)
						Press(dialog, "Print");
					preview = preview ?? dialog as PrintPreviewDialog;
					return false;
				};
				Command(form, "Multiple Definitions...").PerformClick();
				Assert.NotNull(preview.Document);
				Assert.StartsWith("Multiple Definitions", dialogs.Texts[0]);
			}
			finally
			{
				views.CaptionBar.SelectedView = "Files";
			}
		});
	}
}
