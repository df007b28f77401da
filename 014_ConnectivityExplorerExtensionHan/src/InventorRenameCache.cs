/*
 * Collects the parts of a batch rename of local files, then carries them out. Callers first
 * register data through the Add methods: standalone renames, per-parent reference swaps,
 * parent-to-project mappings, libraries per project, shared directories, and factory and member
 * nodes. PerformRename then walks the parents in child-first order from GetProcessingOrder. For
 * each parent it copies each child to its new name, repoints the parent's reference through an
 * Apprentice session and saves the parent, and after the parents it copies the standalone renames.
 * UpdatePartumber and UpdateFactoryFolders are separate follow-up passes over the same cached
 * state. The rename steps report through RenameResult objects gathered in a list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Connectivity.Common;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Holds one library entry of a project file: its label, local path and vault path.
	/// PerformRename passes all three to Apprentice.SetLibrary before opening a parent.
	/// </summary>
	public class LibraryReplace
	{
		private string m_Label;
		private string m_Path;
		private string m_VaultPath;

		public LibraryReplace(string label,
							  string path,
							  string vaultPath)
		{
			m_Label = label;
			m_Path = path;
			m_VaultPath = vaultPath;
		}

		public string Label
		{
			get
			{
				return m_Label;
			}
		}

		public string Path
		{
			get
			{
				return m_Path;
			}
		}

		public string VaultPath
		{
			get
			{
				return m_VaultPath;
			}
		}
	}
	/// <summary>
	/// One child reference to swap inside a parent, as the child's path before and after the
	/// rename. OldPath also serves as the child key in GetProcessingOrder, and UpdatePartNumber is
	/// the only property that can be changed after construction.
	/// </summary>
	public class ReferenceReplace
	{
		private string m_oldPath;
		private string m_newPath;
		private bool m_updatePartNumber;

		public ReferenceReplace(string oldPath,
								string newPath,
								bool updatePartNumber)
		{
			m_oldPath = oldPath;
			m_newPath = newPath;
			m_updatePartNumber = updatePartNumber;
		}

		public bool UpdatePartNumber
		{
			get
			{
				return m_updatePartNumber;
			}
			set
			{
				m_updatePartNumber = value;
			}
		}

		public string OldPath
		{
			get
			{
				return m_oldPath;
			}
		}

		public string NewPath
		{
			get
			{
				return m_newPath;
			}
		}
	}

	public class InventorRenameCache
	{
		// Key: string, fully qualified name of the rename file operation node
		// Value: these dir(s) contain the shared files used by the above rename file node
		private Hashtable m_renameSharedDirs = new Hashtable();

		// Key: full qualified ipj file name (in local workspace)
		// Value: hashtable library table used by the above ipj
		//        Key: string, library node label name
		//        Value: LibraryReplace object  contain library info
		private Hashtable m_ipj2LibraryReplace = new Hashtable();

		// Key: string, parent assy file name (in local workspace)
		// Value: string, full qualified ipj file name (in local workspace)
		private Hashtable m_parent2Ipj = new Hashtable();

		// Key: string, parent assy file name
		// Value: An ArrayList of ReferenceReplace object
		private Hashtable m_parent2ReferenceReplace = new Hashtable();

		// Key: string, local path of rename node before the rename operation
		// Value: string, local path of rename node after the rename operation
		private Hashtable m_renameOps = new Hashtable();

		// Key: PluginOperationNode, rename factory member operation
		// Value: none
		private Hashtable m_factories = new Hashtable();

		// Key: string, local path of the factory member operation before the rename operation
		// Value: PluginOperationNode, rename factory member operation
		private Hashtable m_memberFiles = new Hashtable();

		// List of ReferenceReplaces that are needed to update the part number.
		private List<ReferenceReplace> m_updatePartNumberInfos = new List<ReferenceReplace>();

		public InventorRenameCache(){}

		/// <summary>
		/// Only UpdatePartumber reads these entries, and it opens each NewPath, so that pass
		/// belongs after the files have been copied.
		/// </summary>
		public void AddUpdatePartNumberInfo(ReferenceReplace refReplace)
		{
			m_updatePartNumberInfos.Add(refReplace);
		}

		/// <summary>
		/// The first node registered for a local path wins; a later node with the same path keeps
		/// the earlier directory list. RenameFile and ReplaceReferencedFile read the stored value
		/// as a collection of directory strings.
		/// </summary>
		public void AddSharedFiles(PluginOperationNode opNode)
		{
			if (!m_renameSharedDirs.ContainsKey(opNode.LocalPath))
				m_renameSharedDirs[opNode.LocalPath] = opNode.SharedDirs;
		}

		/// <summary>
		/// The Hashtable is used as a set keyed by the node itself, so adding the same node twice
		/// has no effect.
		/// </summary>
		public void AddFactory(PluginOperationNode opNode)
		{
			if (!m_factories.ContainsKey(opNode))
				m_factories.Add(opNode, String.Empty);
		}

		/// <summary>
		/// Maps the member's local path to its factory node so IsFactoryAndMember can later tell
		/// whether a parent is that member's factory. The first registration for a path wins.
		/// </summary>
		public void AddMember(PluginOperationNode opNode)
		{
			string file = opNode.LocalPath;
			if (!m_memberFiles.ContainsKey(file))
				m_memberFiles.Add(file, opNode.Factory);
		}

		/// <summary>
		/// A parent may be registered many times, but only against one project file. Names are
		/// compared ignoring case, so "A.ipj" and "a.ipj" count as the same and the first spelling
		/// is kept, while a different project throws with a localized message. The key lookup
		/// itself is case-sensitive.
		/// </summary>
		public void AddProjectFileMapping(string parentFileName,
										  string ipjName)
		{
			if (m_parent2Ipj.Contains(parentFileName))
			{
				string oldIpjName = m_parent2Ipj[parentFileName] as string;
				if (String.Compare(oldIpjName, ipjName, true) != 0)
				{
					throw new Exception(String.Format(Utilities.ResourceUtil.GetString("renameIpjNotUnique"),
						parentFileName,
						m_parent2Ipj[parentFileName],
						ipjName));
				}
			}
			else
			{
				m_parent2Ipj.Add(parentFileName, ipjName);
			}
		}
		/// <summary>
		/// Builds a two-level table, keyed first by project file name and then by library label.
		/// Within one project, the first path and vault path given for a label are kept and later
		/// ones are dropped.
		/// </summary>
		public void AddLibraryMapping(string label,
			string path,
			string vaultPath,
			string ipjName)
		{
			if (m_ipj2LibraryReplace.Contains(ipjName))
			{
				Hashtable libReplaceTable = m_ipj2LibraryReplace[ipjName] as Hashtable;
				if (!libReplaceTable.Contains(label))
				{
					libReplaceTable.Add(label, new LibraryReplace(label, path, vaultPath));
				}
			}
			else
			{
				Hashtable libReplaceTable = new Hashtable();
				libReplaceTable.Add(label, new LibraryReplace(label, path, vaultPath));
				m_ipj2LibraryReplace.Add(ipjName, libReplaceTable);
			}
		}

		/// <summary>
		/// Standalone renames are keyed by old path, and a repeated old path keeps its first new
		/// path.
		/// </summary>
		public void AddRename(string fileOld, string fileNew, bool updatePartNumber)
		{
			if (!m_renameOps.Contains(fileOld))
			{
				m_renameOps.Add(fileOld, fileNew);
			}
		}
		/// <summary>
		/// Appends to the parent's list in call order with no duplicate check, and PerformRename
		/// processes each list in that same order.
		/// </summary>
		public void AddReferenceReplace(string childOld, string childNew, string parent, bool updatePartNumber)
		{
			if (m_parent2ReferenceReplace.Contains(parent))
			{
				ArrayList childOldNews = m_parent2ReferenceReplace[parent] as ArrayList;
				childOldNews.Add(new ReferenceReplace(childOld, childNew, updatePartNumber));
			}
			else
			{
				ArrayList childOldNews = new ArrayList();
				childOldNews.Add(new ReferenceReplace(childOld, childNew, updatePartNumber));
				m_parent2ReferenceReplace.Add(parent, childOldNews);
			}
		}

		/// <summary>
		/// Makes the new file by copying, so the old file stays in place, then copies the same file
		/// name inside every shared directory registered for the old path. It returns a failed
		/// result when the old file is missing or the new path is rejected by FileInfo. It returns
		/// null when the new file already exists, which callers read as a skipped rename, and
		/// returns success otherwise.
		/// </summary>
		private RenameResult RenameFile(string fileNameOld, string fileNameNew)
		{
			FileInfo fi = new FileInfo(fileNameOld);
			if (!fi.Exists)
			{
				Utilities.ResourceUtil.Format("renameFileNotExist", fileNameOld);
				return new InventorRenameFileResult(fileNameOld, fileNameNew, false);
			}
			FileInfo fiNew;
			try
			{
				fiNew = new FileInfo(fileNameNew);
			}
			catch
			{
				return new InventorRenameFileResult(fileNameOld, fileNameNew, false);
			}
			if (!fiNew.Exists)
			{
				InventorRenameFileResult renameResult = null;
				try
				{
					// Rename the main file first
					File.Copy(fileNameOld, fileNameNew);
					ICollection sharedDirs = m_renameSharedDirs[fileNameOld] as ICollection;
					if (sharedDirs != null)
					{
						foreach (string dir in sharedDirs)
						{
							// Shared copies use only the file names, so a folder part in the new
							// path is dropped. For example, old C:\W\a.ipt and new C:\W\b.ipt with
							// shared dir C:\W\S also copy C:\W\S\a.ipt to C:\W\S\b.ipt, and a
							// missing shared copy makes the whole rename report failure.
							string strOld = dir + '\\' + Path.GetFileName(fileNameOld);
							string strNew = dir + '\\' + Path.GetFileName(fileNameNew);
							File.Copy(strOld, strNew);
						}
					}
					renameResult = new InventorRenameFileResult(fileNameOld, fileNameNew, true);
				}
				catch
				{
					renameResult = new InventorRenameFileResult(fileNameOld, fileNameNew, false);
				}
				return renameResult;
			}
			// Null tells callers that the target already existed and nothing was copied.
			return null;
		}

		/// <summary>
		/// Scans the open document's cached reference list for the first entry equal, ignoring
		/// case, to the old path or to its copy in one of its shared directories. It then points
		/// that entry at the matching new name. If nothing matches, the result still reports
		/// success, carrying the original names.
		/// </summary>
		private RenameResult ReplaceReferencedFile(Apprentice apprentice, string filenameOld, string filenameNew)
		{
			string parentFileName = apprentice.DocFileName;
			ArrayList referencedFileNames = apprentice.GetCacheReferencedFiles();
			// Starts at 1 because SetCacheReferencedFileName takes 1-based positions, so the third
			// reference is slot 3. The counter only advances past entries that don't match,
			// because a match returns.
			int nfile = 1;
			foreach (string rfile in referencedFileNames)
			{
				string newFilenameOld = filenameOld;
				string newFilenameNew = filenameNew;
				bool found = false;
				if (String.Compare(filenameOld, rfile, true) == 0)
				{
					found = true;
				}
				else if (m_renameSharedDirs.ContainsKey(filenameOld))
				{
					ICollection sharedDirs = m_renameSharedDirs[filenameOld] as ICollection;
					foreach (string dir in sharedDirs)
					{
						string strSharedFile = dir + '\\' + Path.GetFileName(filenameOld);
						if (strSharedFile.ToLower() == rfile.ToLower())
						{
							newFilenameOld = strSharedFile;
							newFilenameNew = dir + '\\' + Path.GetFileName(filenameNew);
							found = true;
							break;
						}
					}
				}
				if (found)
				{
					try
					{
						apprentice.SetCacheReferencedFileName(nfile, newFilenameNew);
						return new InventorRenameReferenceReplaceResult(
																		newFilenameOld,
																		newFilenameNew,
																		parentFileName,
																		true
						);
					}
					catch (Exception e)
					{
						InventorRenameReferenceReplaceResult result =
							new InventorRenameReferenceReplaceResult(
							newFilenameOld, newFilenameNew, parentFileName, false
							);
						// With the exception text stored, the result's Message switches to the
						// exception template.
						result.CustomMessage = e.Message;
						return result;
					}
				}
				nfile++;
			}
			return new InventorRenameReferenceReplaceResult(
															filenameOld,
															filenameNew,
															parentFileName,
															true
				);
		}

		/// <summary>
		/// Returns parent names ordered so that each parent comes after every parent it references,
		/// which lets a nested parent be saved before the parent that contains it. Only keys of
		/// m_parent2Ipj are numbered. Every key of m_parent2ReferenceReplace must also be one of
		/// them, or unboxing its missing index throws.
		/// </summary>
		private ArrayList GetProcessingOrder()
		{
			// Generate local parent reference dependency info
			Hashtable nameTable = new Hashtable();  // mapping from number to name
			Hashtable indexTable = new Hashtable(); // mapping from name to number
			int nfile = 0;
			foreach (string parentName in m_parent2Ipj.Keys)
			{
				indexTable.Add(parentName, nfile);
				nameTable.Add(nfile, parentName);
				nfile++;
			}
			int nTotalFiles = nameTable.Count;
			bool[,] dependency = new bool[nTotalFiles, nTotalFiles];
			foreach (string parentName in m_parent2ReferenceReplace.Keys)
			{
				int i = (int)indexTable[parentName];
				ArrayList childOldNews = m_parent2ReferenceReplace[parentName] as ArrayList;
				foreach (ReferenceReplace refRep in childOldNews)
				{
					string childName = refRep.OldPath;
					// Children that are not themselves parents don't affect the order.
					if (indexTable.Contains(childName))
					{
						int j = (int)indexTable[childName];
						dependency[i, j] = true;
					}
				}
			}

			// Extend the direct dependencies through intermediate files
			for (int i = 0; i < nTotalFiles; i++)
			{
				// Whenever i depends on k, i also takes on k's dependencies, so a parent inherits
				// the grandchild it reaches through an intermediate file.
				for (int k = 0; k < nTotalFiles; k++)
				{
					if (dependency[i, k])
					{
						for (int j = 0; j < nTotalFiles; j++)
						{
							if (dependency[k, j])
								dependency[i, j] = true;
						}
					}
				}
			}
			// Sort out the order
			bool[] sortOutFiles = new bool[nTotalFiles];
			ArrayList result = new ArrayList();
			// Each pass takes the lowest-index unsorted file whose row has no dependency left and
			// appends it. It then clears that file's column so parents stop waiting on it, and
			// restarts the scan. Example: A=0 references B=1 and B references C=2. After
			// extension, A's row holds B and C and B's holds C, so the scans append C, then B,
			// then A.
			for (int k = 0; k < nTotalFiles; k++)
			{
				if (sortOutFiles[k])
					continue;
				int i = 0;
				for (i = 0; i < nTotalFiles; i++)
				{
					if (dependency[k, i])
						break;
				}
				if (i == nTotalFiles)
				{
					string parentName = nameTable[k] as string;
					result.Add(parentName);
					int j;
					for (j = 0; j < nTotalFiles; j++)
						dependency[j, k] = false;
					sortOutFiles[k] = true;
					// The value -1 makes the loop increment bring k back to 0 for a fresh scan.
					k = -1;
				}
			}

			return result;
		}

		/// <summary>
		/// Returns "tmp.ipj" in the given folder and writes it only when it is absent, so an
		/// existing file of that name is reused as is. The content comes from a resource template
		/// formatted with a carriage return, split on that character and written one line at a
		/// time.
		/// </summary>
		private string GetTempProjectFileName(string path)
		{
			string file = path + '\\' + "tmp.ipj";
			FileInfo fi = new FileInfo(file);
			if (!fi.Exists)
			{
				char[] delimiter = new char[1] { '\r' };
				StreamWriter sw = new StreamWriter(file);
				string ipjContents = String.Format(Utilities.ResourceUtil.GetString("renameLibraryAssemblyProjectFileContents"), delimiter[0]);
				string[] lines = ipjContents.Split(delimiter);
				foreach (string line in lines)
					sw.WriteLine(line);
				sw.Close();
			}

			return file;
		}

		/// <summary>
		/// Runs in its own Apprentice session and sets the part number of each queued file. A null
		/// result, from a file that couldn't be opened, adds nothing to renameResults.
		/// </summary>
		public void UpdatePartumber(ref ArrayList renameResults)
		{
			if (m_updatePartNumberInfos.Count > 0)
			{
				using (Apprentice subApprentice = new Apprentice())
				{
					foreach (ReferenceReplace refReplace in m_updatePartNumberInfos)
					{
						string strOldAssyName = refReplace.OldPath;
						string strNewAssyName = refReplace.NewPath;
						RenameResult result = UpdatePartNumber(subApprentice, strOldAssyName, strNewAssyName);
						if (result != null)
						{
							renameResults.Add(result);
						}
					}
				}
			}
		}

		/// <summary>
		/// Runs the cached job in one Apprentice session and fills renameResults. It returns true
		/// only when the user cancelled while parents were being processed. It returns false after
		/// a normal finish, and also right after the first failed copy, failed reference swap or
		/// unopenable parent, with that failure as the last result.
		/// </summary>
		public bool PerformRename(IProgressNotifier progressNotifier,
								  out ArrayList renameResults)
		{
			bool cancelled = false;
			using (Apprentice apprentice = new Apprentice())
			{
				renameResults = new ArrayList();

				// Calulate total renames, references and ipjs
				int nTotalFiles = m_renameOps.Count;
				// Parents are processed only when at least one has a project mapping; otherwise
				// the progress total is just the standalone rename count.
				if (m_parent2Ipj.Count > 0)
				{
					try
					{
						ArrayList processingOrder = GetProcessingOrder();

						// The progress total counts each standalone rename, each parent and each
						// child swap. For example, 2 renames and one parent with 3 children give
						// 6.
						nTotalFiles += processingOrder.Count;
						foreach (string strParentName in processingOrder)
						{
							ArrayList childOldNews = m_parent2ReferenceReplace[strParentName] as ArrayList;
							nTotalFiles += childOldNews.Count;
						}

						// Start progress gauging
						progressNotifier.NumFiles = nTotalFiles;
						foreach (string strParentName in processingOrder)
						{
							// A cancel inside the child loop leaves only that loop, so the current
							// parent is still saved, and this check then stops the outer loop.
							if (progressNotifier.DialogCancelled)
							{
								cancelled = true;
								break;
							}
							progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
								String.Format(Utilities.ResourceUtil.GetString("renameProcessingFile"),
											  Path.GetFileName(strParentName)),
								'\\');

							// Get project file and handle libraries
							string ipjName = m_parent2Ipj[strParentName] as string;
							// A null project name gives the parent a tmp.ipj in its own folder.
							// For example, C:\W\sub\a.iam gets C:\W\sub\tmp.ipj, and libraries are
							// then looked up under that generated name.
							if (ipjName == null)
							{
								// Create this ipj file in the same folder for the nested parent
								string path = strParentName.Substring(0, strParentName.LastIndexOf('\\'));
								ipjName = GetTempProjectFileName(path);
							}
							apprentice.ProjectFile = ipjName;
							Hashtable libReplaceTable = m_ipj2LibraryReplace[ipjName] as Hashtable;
							if (libReplaceTable != null)
							{
								foreach (LibraryReplace libReplace in libReplaceTable.Values)
								{
									apprentice.SetLibrary(libReplace.Label, libReplace.Path, libReplace.VaultPath);
								}
							}

							// Open doc
							if (!OpenApprenticeDoc(apprentice, strParentName, renameResults))
							{
								return false;
							}

							// Replace children and rename children, then save the parent
							ArrayList childOldNews = m_parent2ReferenceReplace[strParentName] as ArrayList;
							foreach (ReferenceReplace refReplace in childOldNews)
							{
								if (progressNotifier.DialogCancelled)
								{
									cancelled = true;
									break;
								}
								progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
									string.Format(Utilities.ResourceUtil.GetString("renameRenamingFile"),
												  Path.GetFileName(refReplace.OldPath),
												  Path.GetFileName(refReplace.NewPath)),
									'\\');

								// The child is copied before the parent's reference is swapped,
								// and a failed copy ends the run before the parent is saved.
								RenameResult renameResult =
										RenameFile(refReplace.OldPath, refReplace.NewPath);
								// Report rename failure and skip the ref replace
								if (renameResult != null && !renameResult.Success)
								{
									renameResults.Add(renameResult);
									return false;
								}

								// When the child is a shared dir file and the parent and child
								// belong to the same factory, skip factory table update.
								RenameResult refReplaceResult;
								// When the parent is this member's factory, the member name is
								// changed by bare file name in the factory table instead of
								// swapping a reference path.
								if (IsFactoryAndMember(strParentName, refReplace.OldPath))
								{
									refReplaceResult = UpdateFactoryTable(apprentice,
																Path.GetFileName(refReplace.OldPath),
																Path.GetFileName(refReplace.NewPath));
								}
								else
								{
									refReplaceResult = ReplaceReferencedFile(apprentice,
															  refReplace.OldPath,
															  refReplace.NewPath);
								}

								if (refReplaceResult != null)
								{
									renameResults.Add(refReplaceResult);
								}

								// Report successful rename only when ref replace successful
								//   Don't report successful rename if ref replace unsuccessful
								// Report successful ref replace only when rename not performed
								//   because the new file doesn't exist
								// Return when ref replace failure
								if (renameResult != null)
								{
									if (refReplaceResult == null ||
										refReplaceResult.Success)
									{
										renameResults.Add(renameResult);
									}
								}
								if (refReplaceResult != null && !refReplaceResult.Success)
								{
									return false;
								}

								progressNotifier.IncrementProgress();
							}

							// Save and close active doc
							try
							{
								// A save error is recorded as a failed repair but doesn't end the
								// run, unlike copy and swap failures.
								apprentice.SaveRedirectionInfo();
								apprentice.CloseDoc();
								renameResults.Add(new InventorRepairFileResult(strParentName, true));
							}
							catch (Exception e)
							{
								renameResults.Add(
									new InventorRepairFileResult(
										strParentName,
										false,
										Utilities.ResourceUtil.GetString("renameFileSaveError") + " " + e.Message
									)
								);
							}
							progressNotifier.IncrementProgress();
						}
					}
					catch (Exception e)
					{
						// Any exception thrown during parent processing ends the parent work and
						// becomes one error result. The standalone renames below still run.
						renameResults.Add(new InventorRenameErrorResult(e.Message));
					}
				}
				else
				{
					progressNotifier.NumFiles = nTotalFiles;
				}

				// Process those standalone renames
				foreach (string strOld in m_renameOps.Keys)
				{
                    // Standalone renames run after all parents, in Hashtable key order rather than
                    // the order they were added.
                    string strNew = m_renameOps[strOld] as string;
                    // Cancelling here adds a cancelled status but leaves the returned flag
                    // unchanged.
                    if (progressNotifier.DialogCancelled)
                    {
                        renameResults.Add(new PluginStatus(string.Empty, PluginStatus.PluginStatusCode.Cancelled, string.Empty));
				        break;
                    }
					progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
						string.Format(Utilities.ResourceUtil.GetString("renameRenamingFile"), 
									  Path.GetFileName(strOld),
									  Path.GetFileName(strNew)),
									  '\\');
					RenameResult renameResult = RenameFile(strOld, strNew);
					if (renameResult != null)
					{
						renameResults.Add(renameResult);
					}
					progressNotifier.IncrementProgress();
					// A skipped rename (null) still advances progress but adds no result.
					if (renameResult != null && !renameResult.Success)
					{
						return false;
					}
				}
			}
			return cancelled;
		}

		/// <summary>
		/// The member path lookup is case-sensitive, while the comparison with the factory's local
		/// path ignores case. Returns false when the member was never registered.
		/// </summary>
		public bool IsFactoryAndMember(string factoryFile, string memberFile)
		{
			string file = memberFile;
			if (m_memberFiles.ContainsKey(file))
			{
				PluginOperationNode factory = m_memberFiles[file] as PluginOperationNode;
				return (String.Compare(factory.LocalPath, factoryFile, true) == 0);
			}
			return false;
		}

		/// <summary>
		/// For each factory with a new name, looks up the store folder named after the old file
		/// name without extension, under the factory's virtual path, and renames it to the new name
		/// without extension. For example, under "$/P", Bolt.ipt renamed to Bolt2.ipt renames
		/// "$/P/Bolt" to "Bolt2". A failed or empty lookup skips that factory without a result.
		/// </summary>
		public ArrayList UpdateFactoryFolders()
		{
			ArrayList results = new ArrayList();

			foreach (PluginOperationNode factory in m_factories.Keys)
			{
				if (factory.NewFileName.Length > 0)
				{
					string NewName = System.IO.Path.GetFileNameWithoutExtension(factory.NewFileName);
					string OldName = System.IO.Path.GetFileNameWithoutExtension(factory.OriginalFileName);

					Connectivity.Services.Document.Folder folder = null;
					try
					{
						folder = Folders.GetFolderByPath(factory.VirtualPath + '/' + OldName);
					}
					catch (Exception) { }

					if (folder != null)
					{
					    // The reported old name is the folder's own name, which can differ in case
					    // from the name derived from the file.
					    OldName = folder.Name;
						if (SimpleRenameFolderCommand.DoRename(folder, NewName, true))
						{
							results.Add(new InventorRenameFolderResult(OldName, NewName, true));
						}
						else
						{
							results.Add(new InventorRenameFolderResult(OldName, NewName, false));
						}
					}
				}
			}

			return results;
		}

		/// <summary>
		/// Returns a result only when the Apprentice call yields a non-empty warning. On null,
		/// PerformRename adds no swap result and carries on.
		/// </summary>
		private RenameResult UpdateFactoryTable(Apprentice apprentice, string oldMemberName, string newMemberName)
		{
			RenameResult result = null;
			string warning = apprentice.UpdateMemberName(oldMemberName, newMemberName);
			if (warning != null && warning.Length > 0)
			{
				result = new UpdateMemberNameRenameResult(oldMemberName, newMemberName, warning);
			}
			return result;
		}

		/// <summary>
		/// Opens the renamed file and sets its part number to its file name without extension, so
		/// C:\W\Bolt2.ipt gets Bolt2. Returns null when the file can't be opened or needs
		/// migrating.
		/// </summary>
		private RenameResult UpdatePartNumber(Apprentice apprentice, string oldFileName, string newFileName)
		{
			RenameResult result = null;

			System.Collections.ArrayList renameResults = new System.Collections.ArrayList();

			if (OpenApprenticeDoc(apprentice, newFileName, renameResults))
			{
				if (apprentice.UpdatePartNumber(Path.GetFileNameWithoutExtension(newFileName)))
				{
					result = new InventorUpdatePartNumberResult(newFileName, true);
				}
				else
				{
					result = new InventorUpdatePartNumberResult(newFileName, false);
				}
				apprentice.CloseDoc();
			}
			return result;
		}

		/// <summary>
		/// A null DocFileName after OpenDoc is taken as a failure to open. On that failure or on a
		/// migration need, a repair error is added and false returned, so PerformRename stops and
		/// UpdatePartNumber skips the file.
		/// </summary>
		private bool OpenApprenticeDoc(Apprentice apprentice,
									   string file,
									   ArrayList renameResults)
		{
			apprentice.OpenDoc(file);
			if (apprentice.DocFileName == null)
			{
				renameResults.Add(new InventorRepairFileResult(file, false, Utilities.ResourceUtil.GetString("renameCannotOpenFile")));
				return false;
			}
			if (apprentice.DocNeedsMigrating)
			{
				renameResults.Add(new InventorRepairFileResult(file, false, Utilities.ResourceUtil.GetString("renameFileNeedsToBeMigrated")));
				return false;
			}
			return true;
		}
	}
}
