using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Connectivity.Explorer;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using DevExpress.XtraTreeList;
using Xunit;

// Edit, View and View in Window of components (handed on to the file type's extension handler),
// adding files and checking them in with the DWF and BOM settings forms, and files' General tabs,
// as a person does them in the main window (the same server and vault as JobsTests).
public partial class JobsTests
{
	// Answers the dialogs and message boxes a step opens, the innermost first and each once, as a
	// person would: Answer runs once the dialog is up (so a dialog it opens gets its own turn); a
	// dialog it doesn't take is closed. Progress dialogs close themselves.
	private sealed class Dialogs : IDisposable
	{
		private readonly Timer m_timer = new Timer();
		private readonly List<Form> m_seen = new List<Form>();
		public readonly List<string> Texts = new List<string>();
		public Func<Form, bool> Answer;

		public Dialogs()
		{
			m_timer.Interval = 200;
			m_timer.Tick += delegate
			{
				Form top = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && !m_seen.Contains(f)
					&& (f.Modal || f.GetType().Name.Contains("MessageBox")) && !(f is Connectivity.Common.CommonProgressDlg));
				if (top == null)
					return;
				m_seen.Add(top);
				Texts.Add(top.Text + ": " + TextOf(top));
				top.BeginInvoke((MethodInvoker)delegate
				{
					if (!top.IsDisposed && (Answer == null || !Answer(top)))
						top.Close();
				});
			};
			m_timer.Start();
		}

		private static string TextOf(Control control)
		{
			string text = string.Empty;
			// Mono's message box draws its text itself: it is in the form's fields.
			foreach (System.Reflection.FieldInfo field in control.GetType().GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic))
			{
				if (field.FieldType == typeof(string) && field.DeclaringType == control.GetType())
					text += " " + field.GetValue(control);
			}
			foreach (Control child in control.Controls)
				text += " " + child.Text + TextOf(child);
			return text.Trim();
		}

		public void Dispose()
		{
			m_timer.Stop();
		}
	}

	// Signs in, opens the main window on a folder of the vault's root and runs the job on its files view.
	private void InFolder(string folder, Action<ExplorerForm, FolderViewControl, Dialogs> job)
	{
		Ui.Run(() =>
		{
			using (Dialogs dialogs = new Dialogs())
			{
				ExplorerStart start = StartTests.Start();
				Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
				ExplorerForm form = start.CreateMainWindow();
				form.Show();
				try
				{
					form.NavigationControl.Tree.SelectedNode = form.NavigationControl.Tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == folder);
					job(form, (FolderViewControl)((MultiViewControl)form.ViewControl).GetActiveControl(), dialogs);
				}
				finally
				{
					form.Close();
					form.Dispose();
					Console.WriteLine("dialogs: " + string.Join(" | ", dialogs.Texts));
				}
			}
		});
	}

	private Connectivity.Services.Document.File Latest(string path)
	{
		return m_vault.Service.FileServices.FindFilebyPath(path);
	}

	private static void Tick(Control parent, string text, bool value)
	{
		Controls(parent).OfType<CheckBox>().Single(c => c.Text == text).Checked = value;
	}

	// Selects the rows of the named files in the files view (a multiple selection).
	private static void SelectFiles(FolderViewControl files, params string[] names)
	{
		files.Grid.ClearSelection();
		for (int row = 0; row < files.Grid.Rows.Count; row++)
		{
			if (names.Contains(files.Grid.Rows[row].Cells[1].Value.ToString()))
				files.Grid.Rows[row].Selected = true;
		}
	}

	[Fact]
	public void EditAndViewComponentsThroughTheirFileTypesHandlers()
	{
		string components = CurrentWorkingFolder.Instance.Retrieve("$/Components");
		// No 3D CAD host has run here (a run of the host stand-in records itself as the last one).
		Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\Autodesk\Inventor\Current Version", false);
		InProducts((form, tree, boxes) =>
		{
			// Edit the assembly: the 3D CAD host's handler (014) takes .iam; it downloads the
			// assembly's part beside it, then looks for the host last run, which no registry names:
			// the command shows that error and nothing is checked out.
			System.IO.File.Delete(Path.Combine(components, "Pin.ipt"));
			tree.SelectedNode = tree.Nodes[0];
			Assert.True(Command(form, "Edit").Enabled);
			Command(form, "Edit").PerformClick();
			Assert.True(System.IO.File.Exists(Path.Combine(components, "Pin.ipt")));
			Assert.False(Latest("$/Components/Frame.iam").CheckedOut);
			Assert.Contains("The 3D CAD application is not installed.", Assert.Single(boxes.Texts));

			// View and View in Window of the assembly, then of its part (no DWF to show in a
			// window): the handler downloads the file to its viewer folder and hands it to its
			// launcher, which finds no viewer and says so.
			foreach (TreeNode node in new[] { tree.Nodes[0], tree.Nodes[0].Nodes[0] })
			{
				ProductComponent component = (ProductComponent)node.Tag;
				string viewerFolder = ViewUtils.GetViewerTempDir(component.DefinitionFileVersion);
				foreach (string caption in new[] { "View", "View in Window" })
				{
					if (Directory.Exists(viewerFolder))
						Directory.Delete(viewerFolder, true);
					tree.SelectedNode = node;
					Assert.True(Command(form, caption).Enabled, caption);
					int shown = boxes.Texts.Count;
					Command(form, caption).PerformClick();
					Assert.NotEmpty(Directory.GetFiles(viewerFolder, component.DefinitionFileVersion.Name, SearchOption.AllDirectories));
					Assert.StartsWith("View Error", boxes.Texts[shown]);
				}
			}
		});
	}

	[Fact]
	public void EditAComponentCheckedOutOnAnotherComputerIsRefused()
	{
		Connectivity.Services.Document.File pin = Latest("$/Components/Pin.ipt");
		pin.CheckoutLatestFileVersion(pin.ParentFolders[0], "ANOTHER-PC", "/elsewhere/Pin.ipt", string.Empty, null, null);
		try
		{
			InProducts((form, tree, boxes) =>
			{
				tree.SelectedNode = tree.Nodes[0].Nodes[0];
				Command(form, "Edit").PerformClick();
				Assert.Equal(new[] { "Error: The file can't be edited: it is locked or checked out by another user.   OK" }, boxes.Texts);
				Assert.Equal("ANOTHER-PC", Latest("$/Components/Pin.ipt").CheckedOutMachine);
			});
		}
		finally
		{
			Latest("$/Components/Pin.ipt").UndoCheckout(null);
		}
	}

	[Fact]
	public void AddFilesWithTheDwfAndBomSettingsThenOneTheFolderHoldsAlready()
	{
		if (!m_vault.Service.FolderServices.FolderPathExists("$/Added"))
			m_vault.NewFolder("Added");
		string notes = m_vault.Write("Notes.txt", "notes"), plan = m_vault.Write("Plan.txt", "plan"), bolts = m_vault.Write("Bolts.txt", "bolts");
		Func<string[]> choose = AddFilesCommand.ChooseFiles;
		InFolder("Added", (form, files, dialogs) =>
		{
			// Add Files on the folder: the two files chosen; in the add dialog's settings no DWFs,
			// a BOM extracted (no template is chosen: none is served), then OK.
			AddFilesCommand.ChooseFiles = () => new[] { notes, plan };
			bool settingsShown = false;
			dialogs.Answer = dialog =>
			{
				if (dialog is AddFilesExtForm)
					return Press(dialog, "Settings") && Press(dialog, "OK");
				if (dialog is AddFilesSettingsForm)
				{
					settingsShown = true;
					Tick(dialog, "Create DWF attachments", false);
					Tick(dialog, "Extract BOM with template:", true);
					return Press(dialog, "OK");
				}
				return false;
			};
			Assert.True(Command(form, "Add Files...").Enabled);
			Command(form, "Add Files...").PerformClick();
			Assert.True(settingsShown);
			Assert.Equal(new[] { "Notes.txt", "Plan.txt" }, Enumerable.Range(0, files.Grid.Rows.Count).Select(r => files.Grid.Rows[r].Cells[1].Value.ToString()).OrderBy(n => n).ToArray());
			Assert.False(ProductAddFilesDialogOptions.CreateDwfs);
			Assert.True(ProductAddFilesDialogOptions.ExtractBom);

			// Add again with a file the folder holds already and a drawing: the BOM template
			// named is not there (the add turns extraction off and says so), the drawing's
			// validator refuses it (drawings are added from their application), the server
			// refuses the file it has and the other one is added.
			AddFilesCommand.ChooseFiles = () => new[] { notes, bolts, m_vault.Write("Plan.dwg", "plan") };
			dialogs.Answer = dialog => dialog is AddFilesExtForm && Press(dialog, "OK");
			int shown = dialogs.Texts.Count;
			Command(form, "Add Files...").PerformClick();
			Assert.Equal(new[] { "Bolts.txt", "Notes.txt", "Plan.txt" }, Enumerable.Range(0, files.Grid.Rows.Count).Select(r => files.Grid.Rows[r].Cells[1].Value.ToString()).OrderBy(n => n).ToArray());
			Assert.False(ProductAddFilesDialogOptions.ExtractBom);
			string[] texts = dialogs.Texts.Skip(shown).ToArray();
			Assert.Equal(4, texts.Length);
			Assert.StartsWith("Template Not Available", texts[0]);
			Assert.StartsWith("Add Files: Settings", texts[1]);
			Assert.StartsWith("Add Files: Plan.dwg: Drawings must be added from the CAD application", texts[2]);
			Assert.StartsWith("Add Files: Notes.txt: ", texts[3]);
			Assert.Equal(1, Latest("$/Added/Notes.txt").FileVersion.VersionNumber);
		});
		AddFilesCommand.ChooseFiles = choose;
		ProductAddFilesDialogOptions.CreateDwfs = true;
	}

	[Fact]
	public void CheckFilesOutThenInWithTheCheckInSettingsOneLocalCopyMissing()
	{
		if (!m_vault.Service.FolderServices.FolderPathExists("$/Sheets"))
		{
			Connectivity.Services.Document.Folder sheets = m_vault.NewFolder("Sheets");
			Connectivity.Services.Document.File cover = m_vault.AddFile(sheets, "Cover.txt", "Cover.txt");
			m_vault.AddFile(sheets, "Index.txt", "Index.txt", new[] { cover.FileVersion.Id });
			m_vault.AddFile(sheets, "Parts.txt", "Parts.txt");
		}
		string local = CurrentWorkingFolder.Instance.Retrieve("$/Sheets");
		try
		{
			InFolder("Sheets", (form, files, dialogs) =>
			{
				// Check the three files out together: their local copies come down.
				SelectFiles(files, "Cover.txt", "Index.txt", "Parts.txt");
				Assert.False(Command(form, "Check In...").Enabled);
				Command(form, "Check Out").PerformClick();
				// The files view shows who has them checked out.
				int checkedOutBy = files.Grid.Columns.Cast<DataGridViewColumn>().Single(c => c.HeaderText == "Checked Out By").Index;
				Assert.All(files.Grid.Rows.Cast<DataGridViewRow>(), r => Assert.Equal("Administrator", r.Cells[checkedOutBy].Value));
				foreach (string name in new[] { "Cover.txt", "Index.txt", "Parts.txt" })
				{
					Assert.True(Latest("$/Sheets/" + name).CheckedOut, name);
					System.IO.File.SetAttributes(Path.Combine(local, name), FileAttributes.Normal);
					System.IO.File.WriteAllText(Path.Combine(local, name), name + " changed");
				}
				// A harmless mistake: one local copy is gone before the check-in.
				System.IO.File.Delete(Path.Combine(local, "Parts.txt"));

				// Check In: in the dialog's settings no DWFs, then OK; the file without a local
				// copy is listed as one that can't be checked in, the others are.
				SelectFiles(files, "Cover.txt", "Index.txt", "Parts.txt");
				Assert.True(Command(form, "Check In...").Enabled);
				bool settingsShown = false;
				dialogs.Answer = dialog =>
				{
					if (dialog is CheckInExtForm)
					{
						// The comment typed stays through Settings.
						Controls(dialog).OfType<TextBox>().Single(t => t.Multiline).Text = "sheets revised";
						return Press(dialog, "Settings...") && Press(dialog, "OK");
					}
					if (dialog is CheckinFilesSettingsForm)
					{
						settingsShown = true;
						Tick(dialog, "Create DWF attachment", false);
						return Press(dialog, "Ok");
					}
					return false;
				};
				Command(form, "Check In...").PerformClick();
				Assert.True(settingsShown);
				Assert.False(ProductCheckInDialogOptions.CreateDwfs);
				foreach (string name in new[] { "Cover.txt", "Index.txt" })
				{
					Connectivity.Services.Document.File file = Latest("$/Sheets/" + name);
					Assert.False(file.CheckedOut, name);
					Assert.Equal(2, file.FileVersion.VersionNumber);
					Assert.Equal("sheets revised", file.FileVersion.Comment);
				}
				// The new version keeps the file's reference.
				Assert.Equal("Cover.txt", Assert.Single(Latest("$/Sheets/Index.txt").FileVersion.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None)
					.Cast<Connectivity.Services.Document.FileVersion.Dependency>()).Child.Name);
				Assert.True(Latest("$/Sheets/Parts.txt").CheckedOut);
				Assert.Contains(dialogs.Texts, t => t.StartsWith("Check In: ") && t.Contains("Parts.txt") && t.Contains("can't be checked in"));
			});
		}
		finally
		{
			ProductCheckInDialogOptions.CreateDwfs = true;
			Connectivity.Services.Document.File parts = Latest("$/Sheets/Parts.txt");
			if (parts.CheckedOut)
				parts.UndoCheckout(null);
		}
	}

	[Fact]
	public void TheGeneralTabOfOneFileThenAnother()
	{
		InFolder("Components", (form, files, dialogs) =>
		{
			// Each file selected in turn: the tab shows that file's own properties.
			foreach (string name in new[] { "Frame.iam", "Pin.ipt", "Frame.iam" })
			{
				Assert.True(files.SelectFile(name));
				DevExpress.XtraGrid.GridControl grid = Find<DevExpress.XtraGrid.GridControl>((FileGeneralTabControl)files.FileView.Tabs.TabPages[0].Controls[0]);
				Dictionary<string, string> properties = Enumerable.Range(0, grid.Rows.Count).ToDictionary(r => Convert.ToString(grid.Rows[r].Cells[0].Value), r => Convert.ToString(grid.Rows[r].Cells[1].Value));
				Assert.Equal(name, properties["Client File Name"]);
				Assert.Equal(Latest("$/Components/" + name).FileVersion.FileSize.ToString(), properties["File Size"]);
			}
			Assert.Empty(dialogs.Texts);
		});
	}

	[Fact]
	public void ViewInWindowOfAComponentWithADwfNeedsTheDwfViewer()
	{
		if (!m_vault.Service.FolderServices.FolderPathExists("$/Viewed"))
		{
			// A part with its DWF attachment (a child named like it plus .dwf), in an assembly's BOM.
			Connectivity.Services.Document.Folder viewed = m_vault.NewFolder("Viewed");
			Connectivity.Services.Document.File dwf = m_vault.Service.FolderServices.AddFile(viewed, m_vault.Write("Washer.ipt.dwf", "dwf"), "added", null, null, null, null, null,
				FileClassification.DesignVisualization, false);
			Connectivity.Services.Document.File washer = m_vault.AddFile(viewed, "Washer.ipt", "washer", new[] { dwf.FileVersion.Id });
			BOMData bom = new BOMData();
			bom.GetBom().CompArray = new[] { Comp(1, "Hub", ComponentTypeEnum.Assembly, -1), Comp(2, "Washer", ComponentTypeEnum.Part, washer.FileVersion.Id) };
			bom.AddInstance(1, 2, 1);
			bom.AddStructuredScheme(1);
			m_vault.AddFile(viewed, "Hub.iam", "hub", new[] { washer.FileVersion.Id }, bom);
		}
		InFolder("Viewed", (form, files, dialogs) =>
		{
			MultiViewControl views = (MultiViewControl)form.ViewControl;
			views.CaptionBar.SelectedView = "Products";
			try
			{
				TreeList tree = Find<TreeList>((Control)views.GetActiveControl());
				TreeNode washer = tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text.StartsWith("Washer"));
				string viewerFolder = ViewUtils.GetViewerTempDir(((ProductComponent)washer.Tag).DefinitionFileVersion);
				if (Directory.Exists(viewerFolder))
					Directory.Delete(viewerFolder, true);
				tree.SelectedNode = washer;
				Command(form, "View in Window").PerformClick();
				// Its DWF would show in a window, but no DWF viewer is installed: nothing is downloaded.
				Assert.Equal(new[] { "Error: No DWF viewer is installed.   OK" }, dialogs.Texts);
				Assert.False(Directory.Exists(viewerFolder));
			}
			finally
			{
				views.CaptionBar.SelectedView = "Files";
			}
		});
	}
}
