/*
 * Opens a vault file for editing in the desktop application. It gathers and downloads the file's
 * dependents, optionally adds a project file found from the file's folder, checks the file out and
 * then starts the editor. Each failing step before checkout returns early. After checkout, an
 * exception while looking for or starting the editor shows the error and undoes the checkout. A
 * running instance whose executable matches the last-run path causes the file to be opened through
 * its association; otherwise that executable is started with the file and, when a project was
 * added, a /pf argument.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using System.Diagnostics;
using System.Security.Principal;
using System.Management;
using Connectivity.Common;
using Connectivity.Common.BatchPlot;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Summary description for EditExtensionHandler.
	/// </summary>
	public class EditExtensionHandler : IEditExtensionHandler
	{
		public EditExtensionHandler()
		{

		}

		/// <summary>
		/// Gets the editor display name.
		/// </summary>
		/// <returns></returns>
		public string GetEditorName()
		{
			return Utilities.ResourceUtil.GetString("extHandlerEditInventorDisplay");
		}

		/// <summary>
		/// Executes the Edit command.
		/// </summary>
		/// <param name="editCmdHelper"></param>
		void IEditExtensionHandler.OnExecute(EditCommandHelper editCmdHelper)
		{
			EnhancedHierarchyItem iam = null;

			// Dependents must be collected before the project file is added as an extra dependent,
			// and before DownloadDependents fetches them.
			if(!editCmdHelper.GetDependents())
			{
				//if unsuccessful, get out
				return;
			}

			Folder folder = Folders.GetFolderByPath(editCmdHelper.EditFileVirtualFolderPath);
			ArrayList projectFiles = new ArrayList();
			// The search starts at the edit file's folder. The count decides whether the user is
			// asked, the only candidate is used, or the editor is launched with no project.
			projectFiles = ProjectFileTools.FindAllProjectFiles(projectFiles, ref folder);

			if(projectFiles.Count > 1)
			{
				// With several candidates the user picks one; cancelling aborts the edit before
				// anything is downloaded or checked out.
				SelectProjectFileDialog selectWorkspace = new SelectProjectFileDialog(projectFiles);
				if(selectWorkspace.ShowDialog() == DialogResult.OK)
				{
					int selectedIndex = selectWorkspace.SelectedIndex;
					ProjectFile projectFile = projectFiles[selectedIndex] as ProjectFile;
					// FileVersion is read after GetLatestFileVersion, so the dependent added is
					// the version that call leaves on the file.
					projectFile.file.GetLatestFileVersion();
					FileVersion projectVersion = projectFile.file.FileVersion;
					// iam holds the added project item. Its LocalPath later becomes the /pf
					// argument, and null means no project was added.
					iam = editCmdHelper.AddAdditionalDependent(projectVersion, projectFile.fullPath);
				}
				else
				{
					//if unsuccessful, get out
					return;
				}
			}
			else if(projectFiles.Count == 1)
			{
				ProjectFile projectFile = projectFiles[0] as ProjectFile;
				projectFile.file.GetLatestFileVersion();
				FileVersion workspaceVersion = projectFile.file.FileVersion;
				iam = editCmdHelper.AddAdditionalDependent(workspaceVersion, projectFile.fullPath);
			}

			if(!editCmdHelper.DownloadDependents())
			{
				//if unsuccessful, get out
				return;
			}

			string localPath = editCmdHelper.EditFileLocalPath;
			// With no local path, nothing is checked out or launched.
			if(localPath != string.Empty)
			{
				string inventorPath = ApplicationLocations.GetLastRunInventorPath();
				// Without a known executable the edit stops before checkout, so there is nothing
				// to undo.
				if(inventorPath == string.Empty)
				{
					CommonMessageBox.Show(Utilities.ResourceUtil.GetString("noInventorApplication"), Utilities.ResourceUtil.GetString("editError"));
					return;
				}


				editCmdHelper.CheckoutEditFile();
				try
				{
					//Get all the running inventor use list
					bool openInventor = false;
					{
						try
						{
							// This is a WMI query over processes whose executable path ends in
							// inventor.exe. If WMI throws for any reason, the catch below falls
							// back to Process.GetProcessesByName.
							ManagementObjectSearcher processSearcher = new ManagementObjectSearcher("root\\CIMV2","SELECT * FROM Win32_Process WHERE ExecutablePath like '%inventor.exe'");
                                                        
							foreach(ManagementObject moPro in processSearcher.Get())
							{
								object objID = moPro["ProcessId"];
								//skip the inventor instances started for printing
                                                                if (PrinterUtil.InventorPID.ContainsValue((uint)objID))
                                                                    continue;
								//check if the running inventor is the same version and architecture
								object objPath = moPro["ExecutablePath"];
								FileInfo fi = new FileInfo((string)objPath);
								// The whole test is a case-insensitive full-path comparison with
								// inventorPath; e.g. C:\X\Bin\Inventor.exe matches
								// c:\x\bin\inventor.exe.
								if(fi.Exists && string.Compare(fi.FullName, inventorPath, true) == 0)
								{
									openInventor = true;
									break;
								}
							}
						}
						catch(Exception)
						{
							try
							{
								// This is the fallback when the WMI query fails.
								// MainModule.FileName can throw for processes that cannot be
								// inspected, and any such failure leaves openInventor false, so a
								// new instance is started.
								Process[] localByName = Process.GetProcessesByName("inventor");
								foreach(Process p in localByName)
								{
									if(string.Compare(p.MainModule.FileName, inventorPath, true) == 0)
									{
										openInventor = true;
										break;
									}
								}
							}

							catch(Exception)
							{}
						}
					}

					// Starting the document path alone relies on its file association rather than
					// on inventorPath.
					if(openInventor)
					{
						//open the existing one
						Process.Start(localPath);
					}
					else
					{
						if(iam == null)
						{
							string editFileArg = "\"" + localPath + "\"";
							Process.Start(inventorPath, editFileArg);
						}
						else
						{
							string editFileArg = "\"" + localPath + "\"";
							// The switch and the path are quoted together, giving for example
							// "/pfC:\w\p.ipj" "C:\w\a.iam".
							string projectFileArg = "\"/pf"+iam.LocalPath+"\"";
							string arg = projectFileArg + " " + editFileArg;
							Process.Start(inventorPath, arg);
						}
					}
				}
				catch(Exception ex)
				{
					// Any failure after checkout reverts it, so a failed launch does not leave the
					// file checked out.
					CommonMessageBox.Show(ex);
					editCmdHelper.UndoCheckoutEditFile();
				}
			}
		}

	}
}
