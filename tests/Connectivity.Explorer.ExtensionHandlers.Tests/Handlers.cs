using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Connectivity.Explorer;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Xunit;

/// <summary>
/// The client's start as far as the extension handlers (found in the program's folder and
/// registered with ExtHandlerManager), sample drawings of the CAD host stand-in, and a catcher
/// for the message boxes a handler shows.
/// </summary>
public static class Handlers
{
	private static ExplorerStart m_start;

	/// <summary>The messages the start showed (none when every handler loads).</summary>
	public static List<string> StartMessages;

	/// <summary>Gets each node's file to its local path (the project file's node names its folder; its file goes there).</summary>
	public static ArrayList Download(ArrayList nodes)
	{
		foreach (PluginOperationNode node in nodes)
		{
			if (node.LocalPath == null)
				node.LocalPath = VaultHierarchyItem.FormLocalPathFromVirtualPath(node.VirtualPath + "/" + node.FileVersion.Name);
			Directory.CreateDirectory(Path.GetDirectoryName(node.LocalPath));
			if (!File.Exists(node.LocalPath))
				node.FileVersion.DownloadFileVersion(Path.GetDirectoryName(node.LocalPath), null);
		}
		return nodes;
	}

	public static ExplorerStart Start()
	{
		if (m_start == null)
		{
			Ui.FreshPreferencesFolder();
			ExplorerStart start = new ExplorerStart();
			StartMessages = RunAnsweringMessages(() =>
			{
				start.Initialize();
				start.LoadPlugins();
			});
			m_start = start;
		}
		return m_start;
	}

	/// <summary>The handlers for a command on a file, the preferred first, as the client asks for them.</summary>
	public static object[] For(string command, string fileName)
	{
		Start();
		return ExplorerApp.Instance.ExtHandlerManager.GetCommandHandler(command, fileName, "");
	}

	/// <summary>
	/// Opens the main window on a folder of the vault's root and runs job with its files view and
	/// the Actions menu's command of a caption (the menu as the selection leaves it).
	/// </summary>
	public static void InMainWindow(string folder, Action<FolderViewControl, Func<string, ToolStripMenuItem>> job)
	{
		ExplorerForm form = Start().CreateMainWindow();
		form.Show();
		try
		{
			form.NavigationControl.Tree.SelectedNode = form.NavigationControl.Tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == folder);
			job((FolderViewControl)((MultiViewControl)form.ViewControl).GetActiveControl(),
				caption => form.ActionsMenu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => i.Text == caption));
		}
		finally
		{
			form.Close();
			form.Dispose();
		}
	}

	public static string NewFolder()
	{
		string dir = Path.Combine(Path.GetTempPath(), "exthandlers-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(dir);
		return dir;
	}

	/// <summary>A drawing of the host stand-in (model space and one layout) with extra records appended.</summary>
	public static string Drawing(string path, params string[] records)
	{
		Database db = new Database(true, true);
		db.SaveAs(path, null);
		File.AppendAllLines(path, records);
		return path;
	}

	/// <summary>Runs action on a UI thread; each message box it shows is closed and its text returned.</summary>
	public static List<string> RunAnsweringMessages(Action action)
	{
		List<string> messages = new List<string>();
		Ui.Run(() =>
		{
			Timer timer = new Timer { Interval = 50 };
			HashSet<Form> seen = new HashSet<Form>();
			timer.Tick += (s, e) =>
			{
				foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
				{
					if (form.GetType().Name != "MessageBoxForm" || !form.Visible || !seen.Add(form))
						continue;
					FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
					messages.Add(text == null ? form.Text : (string)text.GetValue(form));
					form.BeginInvoke((Action)(() => form.DialogResult = DialogResult.OK));
				}
			};
			timer.Start();
			try
			{
				action();
			}
			finally
			{
				timer.Stop();
			}
		});
		return messages;
	}
}
