using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>A project file (.ipj) found in a vault folder, with its vault and local paths.</summary>
	public class ProjectFile
	{
		public File file;
		public string fullPath;

		public ProjectFile(File file, string fullPath)
		{
			this.file = file;
			this.fullPath = fullPath;
		}

		public string VirtualPath
		{
			get { return fullPath; }
		}

		public string LocalPath
		{
			get { return VaultHierarchyItem.FormLocalPathFromVirtualPath(fullPath); }
		}

		public override string ToString()
		{
			return fullPath;
		}
	}

	/// <summary>Finds the project files that govern a vault folder: its own, else its nearest parent's.</summary>
	public static class ProjectFileTools
	{
		private static ArrayList ProjectFilesIn(Folder folder)
		{
			ArrayList found = new ArrayList();
			ArrayList[] files = Folders.GetLatestFileVersions(new Folder[] { folder }, File.Attributes.None);
			if (files != null && files.Length > 0)
			{
				foreach (FileVersion fileVersion in files[0])
				{
					if (string.Equals(Path.GetExtension(fileVersion.Name), ".ipj", StringComparison.OrdinalIgnoreCase))
						found.Add(fileVersion);
				}
			}
			return found;
		}

		/// <summary>
		/// The project file of folder or of its nearest parent folder holding one (the first by
		/// name when a folder holds several), and that folder; both null when there is none.
		/// </summary>
		public static void FindProjectFileVersion(FileVersion fileVersion, Folder folder, out FileVersion projectFileVersion, out Folder projectFolder)
		{
			projectFileVersion = null;
			projectFolder = null;
			for (Folder current = folder; current != null; current = current.GetParentFolder())
			{
				ArrayList found = ProjectFilesIn(current);
				if (found.Count > 0)
				{
					found.Sort(new NameComparer());
					projectFileVersion = (FileVersion)found[0];
					projectFolder = current;
					return;
				}
			}
		}

		/// <summary>
		/// Adds every project file (as ProjectFile) of folder and of its parent folders to
		/// projectFiles; folder is left at the nearest folder that holds one.
		/// </summary>
		public static ArrayList FindAllProjectFiles(ArrayList projectFiles, ref Folder folder)
		{
			Folder nearest = null;
			for (Folder current = folder; current != null; current = current.GetParentFolder())
			{
				ArrayList found = ProjectFilesIn(current);
				if (found.Count > 0 && nearest == null)
					nearest = current;
				foreach (FileVersion fileVersion in found)
					projectFiles.Add(new ProjectFile(fileVersion.File, current.FullName.TrimEnd('/') + "/" + fileVersion.Name));
			}
			if (nearest != null)
				folder = nearest;
			return projectFiles;
		}

		private class NameComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				return string.Compare(((FileVersion)x).Name, ((FileVersion)y).Name, StringComparison.OrdinalIgnoreCase);
			}
		}
	}

	/// <summary>Lets the user pick one of several project files.</summary>
	public class SelectProjectFileDialog : Form
	{
		private readonly ListBox m_list = new ListBox();

		public SelectProjectFileDialog(ArrayList projectFiles)
		{
			Text = "Select Project File";
			StartPosition = FormStartPosition.CenterParent;
			m_list.Dock = DockStyle.Fill;
			foreach (ProjectFile projectFile in projectFiles)
				m_list.Items.Add(projectFile.fullPath);
			if (m_list.Items.Count > 0)
				m_list.SelectedIndex = 0;
			Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
			Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
			Controls.Add(m_list);
			Controls.Add(ok);
			Controls.Add(cancel);
			AcceptButton = ok;
			CancelButton = cancel;
		}

		public int SelectedIndex
		{
			get { return m_list.SelectedIndex; }
		}
	}
}
