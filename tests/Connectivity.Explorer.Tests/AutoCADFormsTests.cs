/*
 * Tests drive the add-in's scan-detail dialog and its checkbox hierarchy view inside Ui.Run. The
 * dialog test feeds two newline-separated messages, picks the second list line once the dialog is
 * shown and accepts it. The tree tests build Item models and check that checks pass between tree
 * nodes and models in both directions, skip disabled items, and survive ActivateView.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.AutoCAD.Forms;
using Xunit;

// 007's dialogs as the CAD add-in uses them (no server needed).
public class AutoCADFormsTests
{
	/// <summary>
	/// Type is "Drawing" only when the item has children, otherwise "Xref". Identifier is the
	/// display name, so items with equal names share an identifier.
	/// </summary>
	private class Item : IModel
	{
		public readonly ArrayList Children = new ArrayList();
		public Item(string name, bool enabled) { DisplayName = name; Enabled = enabled; }
		public object Identifier { get { return DisplayName; } }
		public string DisplayName { get; private set; }
		public bool Checked { get; set; }
		public bool Enabled { get; private set; }
		public bool HasCheckbox { get { return true; } }
		public string Type { get { return Children.Count > 0 ? "Drawing" : "Xref"; } }
		public IEnumerator ChildrenIterator { get { return Children.GetEnumerator(); } }
	}

	[Fact]
	public void ScanDetailsListTheMessagesAndReportTheChosenLine()
	{
		Ui.Run(() =>
		{
			using (FileScanDetailDlg dialog = new FileScanDetailDlg())
			{
				dialog.AppendMessageText("a.dwg: checked out\nb.dwg: checked in, version 2");
				int reported = -1;
				// reported stays -1 if the event never fires, which fails the final assertion.
				dialog.FileScanDetailIndexChanged += delegate { reported = dialog.FileScanDetailSelectedIndex; };
				// Shown fires inside the modal loop that ShowDialog starts, so the selection and
				// click happen while ShowDialog is still waiting.
				dialog.Shown += delegate
				{
					ListBox list = (ListBox)FindList(dialog);
					Assert.Equal(2, list.Items.Count);
					list.SelectedIndex = 1;
					((Button)dialog.AcceptButton).PerformClick();
				};
				Assert.Equal(DialogResult.OK, dialog.ShowDialog());
				Assert.Equal(1, reported);
			}
		});
	}

	/// <summary>
	/// Depth-first search in control order that returns the first ListBox found, or null if there
	/// is none.
	/// </summary>
	private static Control FindList(Control parent)
	{
		foreach (Control child in parent.Controls)
		{
			if (child is ListBox)
				return child;
			Control found = FindList(child);
			if (found != null)
				return found;
		}
		return null;
	}

	[Fact]
	public void CheckingADrawingChecksItsReferencesButNotADisabledOne()
	{
		Ui.Run(() =>
		{
			Item root = new Item("main.dwg", true);
			Item xref = new Item("xref.dwg", true);
			Item locked = new Item("locked.dwg", false);
			root.Children.Add(xref);
			root.Children.Add(locked);
			using (Form form = new Form())
			{
				HierarchyViewControl control = new HierarchyViewControl(root);
				control.Dock = DockStyle.Fill;
				form.Controls.Add(control);
				form.Show();
				TreeView tree = control.View.m_treeView;
				Assert.Equal("main.dwg", tree.Nodes[0].Text);
				// Checking the root node should cascade to the enabled xref but skip the disabled
				// item; GetSelectedItems then lists root before xref.
				tree.Nodes[0].Checked = true;
				Assert.True(root.Checked);
				Assert.True(xref.Checked);
				Assert.False(locked.Checked);
				Assert.Equal(new object[] { root, xref }, control.View.GetSelectedItems().ToArray());
				// A change of the model reaches the view.
				control.SetChecked(new ArrayList { xref }, false);
				Assert.False(tree.Nodes[0].Nodes[0].Checked);
			}
		});
	}

	[Fact]
	public void ReactivatingTheViewShowsTheModelsMixedChecksAndKeepsThem()
	{
		Ui.Run(() =>
		{
			Item root = new Item("main.dwg", true);
			Item sub = new Item("sub.dwg", true);
			Item first = new Item("first.dwg", true);
			Item second = new Item("second.dwg", true);
			root.Children.Add(sub);
			sub.Children.Add(first);
			sub.Children.Add(second);
			using (Form form = new Form())
			{
				HierarchyViewControl control = new HierarchyViewControl(root);
				form.Controls.Add(control);
				form.Show();
				// The model changes while the view is away, then the view is shown again.
				sub.Checked = true;
				first.Checked = true;
				control.View.ActivateView();
				TreeNode node = control.View.m_treeView.Nodes[0].Nodes[0];
				Assert.False(second.Checked);
				Assert.True(node.Checked);
				Assert.True(node.Nodes[0].Checked);
				Assert.False(node.Nodes[1].Checked);
				// A check made after it still reaches the model and the children.
				node.Checked = false;
				Assert.False(first.Checked);
			}
		});
	}
}
