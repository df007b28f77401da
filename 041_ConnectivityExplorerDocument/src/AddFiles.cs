using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>What the add-files progress dialog works on, and how it ended.</summary>
	public class AddFilesProgressData
	{
		public ArrayList m_filesToAdd;
		public bool m_formResult;

		public AddFilesProgressData()
		{
		}
	}

	/// <summary>
	/// Adds local files and folders to a vault folder: the add dialog fills FilesToAdd, then
	/// AddFolders makes the vault folders and the progress dialog adds the files.
	/// </summary>
	public class AddCommandHelper
	{
		/// <summary>
		/// The add of a plug-in that extends it (011's DWF and BOM add): given the helper, the
		/// files and folders and topmost, it adds and lists what changed; false when nothing was added.
		/// </summary>
		public delegate bool AddExtensionHandler(AddCommandHelper helper, string[] filesAndFolders, bool topmost, out ArrayList updateList);

		public static AddExtensionHandler AddExtension;

		protected ArrayList m_filesToAdd = new ArrayList();
		protected ArrayList m_updateList = new ArrayList();
		private readonly Folder m_targetFolder;

		public AddCommandHelper(Folder targetFolder)
		{
			m_targetFolder = targetFolder;
		}

		public AddCommandHelper(AddCommandHelper other)
		{
			m_targetFolder = other.m_targetFolder;
			m_filesToAdd = other.m_filesToAdd;
			m_updateList = other.m_updateList;
		}

		public Folder TargetFolder
		{
			get { return m_targetFolder; }
		}

		public ArrayList FilesToAdd
		{
			get { return m_filesToAdd; }
			set { m_filesToAdd = value; }
		}

		public ArrayList UpdateList
		{
			get { return m_updateList; }
		}

		/// <summary>Adds files and folders to target: through the extension when one is set, else the add dialog.</summary>
		public static bool DoAddFilesOperation(Folder target, string[] filesAndFolders, bool topmost, out ArrayList updateList)
		{
			AddCommandHelper helper = new AddCommandHelper(target);
			if (AddExtension != null)
				return AddExtension(helper, filesAndFolders, topmost, out updateList);
			updateList = helper.m_updateList;
			using (AddFilesForm form = new AddFilesForm(helper, topmost, filesAndFolders))
			{
				if (form.ShowDialog() != DialogResult.OK || helper.FilesToAdd.Count == 0)
					return false;
			}
			if (!helper.PreChecksPassed())
				return false;
			helper.AddFolders();
			AddFilesProgressData data = new AddFilesProgressData();
			data.m_filesToAdd = (ArrayList)helper.m_filesToAdd.Clone();
			helper.InitializeProgressBar(data).ShowDialog();
			return data.m_formResult;
		}

		/// <summary>
		/// False (after telling the user) when a file to add is missing; the files their file type's
		/// validator refuses are left out (and its refusals shown).
		/// </summary>
		public bool PreChecksPassed()
		{
			ArrayList keep = new ArrayList();
			ArrayList refusals = new ArrayList();
			foreach (AddFilesForm.AddFilesVaultHierarchyItem item in m_filesToAdd)
			{
				if (!item.IsDirectory && !System.IO.File.Exists(item.LocalPath))
				{
					CommonMessageBox.Show("The file " + item.LocalPath + " does not exist.", "Add Files");
					return false;
				}
				string longMsg, shortMsg;
				ICommandValidatorExtensionHandler validator = item.IsDirectory ? null : FileTypeHandlers.Get<ICommandValidatorExtensionHandler>("document.commandvalidator", item.Name);
				if (validator == null || validator.ValidateAddFile(item.LocalPath, item.VirtualPath.Substring(0, item.VirtualPath.LastIndexOf('/')), out longMsg, out shortMsg))
					keep.Add(item);
				else
					refusals.Add(item.Name + ": " + longMsg);
			}
			if (refusals.Count > 0)
				CommonMessageBox.Show(string.Join("\n", (string[])refusals.ToArray(typeof(string))), "Add Files");
			m_filesToAdd = keep;
			return m_filesToAdd.Count > 0;
		}

		/// <summary>Makes the vault folders of the folder items (those with files under them); the others are dropped.</summary>
		public void AddFolders()
		{
			ArrayList keep = new ArrayList();
			foreach (AddFilesForm.AddFilesVaultHierarchyItem item in m_filesToAdd)
			{
				if (!item.IsDirectory)
				{
					keep.Add(item);
					continue;
				}
				bool hasFiles = false;
				foreach (AddFilesForm.AddFilesVaultHierarchyItem other in m_filesToAdd)
				{
					if (!other.IsDirectory && other.VirtualPath.StartsWith(item.VirtualPath + "/"))
						hasFiles = true;
				}
				if (!hasFiles)
					continue;
				EnsureFolder(item.VirtualPath);
				keep.Add(item);
			}
			m_filesToAdd = keep;
		}

		/// <summary>The vault folder of path, made (with its parents) when missing.</summary>
		internal static Folder EnsureFolder(string path)
		{
			if (Folders.FolderPathExists(path))
				return Folders.GetFolderByPath(path);
			int slash = path.LastIndexOf('/');
			Folder parent = EnsureFolder(path.Substring(0, slash));
			return Folders.AddFolder(parent, path.Substring(slash + 1));
		}

		/// <summary>The dialog that adds data's files one by one, showing each.</summary>
		public CommonProgressDlg InitializeProgressBar(AddFilesProgressData data)
		{
			return new AddFilesProgressDlg(data, m_updateList);
		}

		private class AddFilesProgressDlg : CommonProgressDlg
		{
			private readonly AddFilesProgressData m_data;
			private readonly ArrayList m_updateList;

			public AddFilesProgressDlg(AddFilesProgressData data, ArrayList updateList)
			{
				m_data = data;
				m_updateList = updateList;
				Text = "Add Files";
			}

			protected override void OnShown(EventArgs e)
			{
				base.OnShown(e);
				ArrayList files = new ArrayList();
				foreach (AddFilesForm.AddFilesVaultHierarchyItem item in m_data.m_filesToAdd)
				{
					if (!item.IsDirectory)
						files.Add(item);
				}
				m_progressBar.Maximum = Math.Max(1, files.Count);
				bool ok = true;
				foreach (AddFilesForm.AddFilesVaultHierarchyItem item in files)
				{
					m_label.Text = FormatLabelText(item.VirtualPath, '/');
					System.Windows.Forms.Application.DoEvents();
					try
					{
						int slash = item.VirtualPath.LastIndexOf('/');
						Folder folder = EnsureFolder(item.VirtualPath.Substring(0, slash));
						File file = Folders.AddFile(folder, item.LocalPath, "Added by the explorer", null, null, null, null, item.Bom, Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.None, false);
						m_updateList.Add(new UpdateItem(file as IExplorerObject, folder as IExplorerObject, true, false, false));
					}
					catch (Exception ex)
					{
						ok = false;
						CommonMessageBox.Show(item.Name + ": " + ExplorerApp.ExceptionParser.GetMessage(ex), "Add Files");
					}
					m_progressBar.Value = Math.Min(m_progressBar.Maximum, m_progressBar.Value + 1);
				}
				m_data.m_formResult = ok;
				Close();
			}
		}
	}
}
