using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Framework;
using Xunit;

// The report wizard, the options, multiple definitions and the administration pages, as a person
// runs them from the main window on the products of the folder JobsTests adds.
public partial class JobsTests
{
	// Answers the innermost dialog shown (once each): a dialog a dialog opens is answered too. The
	// rest are closed.
	private sealed class Innermost : IDisposable
	{
		private readonly Timer m_timer = new Timer();
		private readonly System.Collections.Generic.HashSet<Form> m_done = new System.Collections.Generic.HashSet<Form>();
		public readonly System.Collections.Generic.List<string> Texts = new System.Collections.Generic.List<string>();
		public Exception Failure;

		public Innermost(Boxes boxes, Func<Form, bool> answer)
		{
			boxes.Answer = dialog => true;
			m_timer.Interval = 300;
			m_timer.Tick += delegate
			{
				Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal || f.GetType().Name.Contains("MessageBox"));
				if (top == null || !m_done.Add(top))
					return;
				Texts.Add(top.Text);
				// Outside the tick: a dialog the answer opens gets its own ticks.
				top.BeginInvoke((Action)delegate
				{
					bool answered = false;
					try { answered = answer(top); }
					catch (Exception ex) { Failure = ex; }
					if (!answered)
						top.Close();
				});
			};
			m_timer.Start();
		}

		public void Dispose()
		{
			m_timer.Stop();
			if (Failure != null)
				throw new Exception("answering a dialog failed", Failure);
		}
	}

	[Fact]
	public void AReportOfAComponentThroughTheWizardSavedToTheVault()
	{
		if (!m_vault.Service.FolderServices.FolderPathExists("$/Report Templates"))
		{
			Connectivity.Services.Document.Folder templates = m_vault.NewFolder("Report Templates");
			m_vault.AddFile(templates, "Quantities.txt", "select:Name\nselect:Quantity\n");
			m_vault.AddFile(templates, "Parts List.txt", "input:Title\ninput:Prepared by\nselect:Name\nselect:Quantity\ndetail:Type\n");
			m_vault.NewFolder("Reports");
		}
		InProducts((form, tree, boxes) =>
		{
			tree.SelectedNode = tree.Nodes[0];
			// No template folder set yet (a harmless mistake): the wizard says so and doesn't open.
			string settings = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Connectivity", "Reporting");
			if (Directory.Exists(settings))
				Directory.Delete(settings, true);
			Command(form, "Report...").PerformClick();
			Assert.Single(boxes.Texts);
			Assert.Contains("No report template folder is set", boxes.Texts[0]);

			// The administrator sets it on the administration's templates page.
			using (new Innermost(boxes, dialog =>
			{
				TabControl tabs = Controls(dialog).OfType<TabControl>().FirstOrDefault();
				if (tabs != null)
				{
					tabs.SelectedIndex = 1;
					Press(dialog, "Reports...");
					dialog.Close();
					return true;
				}
				TreeView folders = Controls(dialog).OfType<TreeView>().Single();
				folders.SelectedNode = folders.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == "Report Templates");
				return Press(dialog, "OK");
			}))
				form.ShowAdministration();

			// The wizard: a template, its values, a filter, the order, then the report into the vault.
			string[] listed = null, sortColumns = null;
			string added = null;
			using (new Innermost(boxes, dialog =>
			{
				WizardDialog wizard = dialog as WizardDialog;
				if (wizard == null)
				{
					// The Add to Vault dialog: the report's name and folder.
					Assert.IsType<Connectivity.Explorer.Document.AddReportForm>(dialog);
					Connectivity.Explorer.Document.AddReportForm add = (Connectivity.Explorer.Document.AddReportForm)dialog;
					added = add.ReportFileName;
					add.FolderPath = "$/Reports";
					add.Comments = "report";
					return Press(dialog, "OK");
				}
				ListBox templates = Controls(wizard.CurrentPage).OfType<ListBox>().Single();
				listed = templates.Items.Cast<object>().Select(i => i.ToString()).ToArray();
				// No label or box of the page lies over the list (its items would be hidden under them).
				Assert.DoesNotContain(templates.Parent.Controls.Cast<Control>(), c => c != templates && c.Bounds.IntersectsWith(templates.Bounds));
				templates.SelectedIndex = 0;
				wizard.GoNext();
				DataGridView values = Controls(wizard.CurrentPage).OfType<DataGridView>().Single();
				values.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Title").Cells[1].Value = "Frame parts";
				wizard.GoNext();
				AdvancedConditionBuilder filter = Controls(wizard.CurrentPage).OfType<AdvancedConditionBuilder>().Single();
				filter.SetCurrent(null, SearchCondition.ConditionType.Contains, "a");
				Assert.True(filter.AddCurrent());
				wizard.GoNext();
				ListBox columns = Controls(wizard.CurrentPage).OfType<ListBox>().Single();
				sortColumns = columns.Items.Cast<string>().ToArray();
				Assert.DoesNotContain(columns.Parent.Controls.Cast<Control>(), c => c != columns && c.Bounds.IntersectsWith(columns.Bounds));
				Controls(wizard.CurrentPage).OfType<RadioButton>().Single(b => b.Name == "m_sortOn").Checked = true;
				columns.SelectedItem = "Name";
				Controls(wizard.CurrentPage).OfType<RadioButton>().Single(b => b.Name == "m_descending").Checked = true;
				wizard.GoNext();
				Assert.Equal(4, wizard.CurrentPageIndex);
				Press(wizard, "Add to Vault...");
				wizard.Close();
				return true;
			}))
				Command(form, "Report...").PerformClick();
			Assert.Equal(new[] { "Parts List.txt", "Quantities.txt" }, listed);
			Assert.Equal(new[] { "Name", "Quantity", "Type" }, sortColumns);
			Assert.Equal("Frame_Report.xls", added);
			Connectivity.Services.Document.File report = m_vault.Service.FileServices.FindFilebyPath("$/Reports/" + added);
			string local = Path.Combine(m_vault.Local, "report");
			Directory.CreateDirectory(local);
			report.FileVersion.DownloadFileVersion(local, null);
			string[] lines = System.IO.File.ReadAllLines(Path.Combine(local, added));
			Assert.Contains("Title\tFrame parts", lines);
			Assert.Contains("Sort\tName\tdescending", lines);
			// The columns, then the rows holding "a" (both, by name in descending order).
			int header = Array.IndexOf(lines, "Name\tQuantity\tType");
			Assert.Equal(new[] { "Pin\t2\tPart", "Frame\t0\tAssembly" }, lines.Skip(header + 1).ToArray());
		});
	}

	[Fact]
	public void OptionsChangedSavedAndReadBack()
	{
		InProducts((form, tree, boxes) =>
		{
			tree.SelectedNode = tree.Nodes[0];
			Func<Form, string, CheckBox> box = (dialog, text) => Controls(dialog).OfType<CheckBox>().Single(b => b.Text == text);
			bool large = false, hidden = false;
			// Changed, then Cancel (a harmless mistake): nothing is kept.
			using (new Innermost(boxes, dialog =>
			{
				box(dialog, "Use large status icons").Checked = true;
				return Press(dialog, "Cancel");
			}))
				Command(form, "Options...").PerformClick();
			// Changed and saved through OK.
			using (new Innermost(boxes, dialog =>
			{
				Assert.False(box(dialog, "Use large status icons").Checked);
				box(dialog, "Use large status icons").Checked = true;
				box(dialog, "Show hidden files").Checked = true;
				return Press(dialog, "OK");
			}))
				Command(form, "Options...").PerformClick();
			// Read back: the dialog shows them, the preferences file holds them.
			using (new Innermost(boxes, dialog =>
			{
				large = box(dialog, "Use large status icons").Checked;
				hidden = box(dialog, "Show hidden files").Checked;
				return Press(dialog, "Cancel");
			}))
				Command(form, "Options...").PerformClick();
			Assert.True(large);
			Assert.True(hidden);
			string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Connectivity", "GlobalPreferences.xml");
			Assert.Contains("ShowHiddenFiles", System.IO.File.ReadAllText(file));
			ExplorerApp.GlobalPreferences.Load("");
			Assert.True(ExplorerApp.GlobalPreferences.Get("GeneralOptions", "UseLargeStatusIcons", false));
		});
	}

	[Fact]
	public void AComponentPropertysDisplayNameRenamedOnTheAdministrationPage()
	{
		InProducts((form, tree, boxes) =>
		{
			string[] names = null;
			// Two names changed, one of them emptied (a harmless mistake: it keeps its name).
			using (new Innermost(boxes, dialog =>
			{
				TabControl tabs = Controls(dialog).OfType<TabControl>().FirstOrDefault();
				if (tabs != null)
				{
					Assert.Equal(new[] { "Component Properties", "Component Templates" }, tabs.TabPages.Cast<TabPage>().Select(t => t.Text).ToArray());
					Press(dialog, "Properties...");
					dialog.Close();
					return true;
				}
				DataGridView grid = ((Connectivity.Explorer.Document.PropertyManagementForm)dialog).Grid;
				names = grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[0].Value).ToArray();
				grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "File Status").Cells[0].Value = "Status of the File";
				grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "File Hidden").Cells[0].Value = "";
				return Press(dialog, "OK");
			}))
				form.ShowAdministration();
			Assert.Contains("Created By", names);
			string[] after = Components.GetAllPropertyDefinitionsExtended().Cast<Connectivity.Services.Component.Component.Property.Definition>().Select(d => d.DisplayName).ToArray();
			Assert.Contains("Status of the File", after);
			Assert.DoesNotContain("File Status", after);
			Assert.Contains("File Hidden", after);
		});
	}
}
