using System;
using System.Diagnostics;
using System.IO;
using System.Collections;

namespace Connectivity.Explorer.ExtensionHandlerCimmetry
{
	public class ViewLauncherExtHandler: Connectivity.Explorer.Document.IViewLauncherExtensionHandler
	{
		private string m_projectFile;
		private string m_fileToView;

		public ViewLauncherExtHandler()
		{
		
		}

		#region IViewLauncherExtensionHandler Members
		/// <summary>
		/// Get the file name wildcards for viewing a file
		/// </summary>
		/// <param name="fileName">The file name  of the file to view</param>
		/// <returns>The wild card for the viewing file restriction</returns>
		/// <remarks>An empty implementation is for backwards compatibility</remarks>
		public string GetViewFileRestriction(string fileName)
		{
			return String.Empty;
		}

		/// <summary>
		/// Launch the AutoVue viewer on a file.
		/// </summary>
		/// <param name="fileToView">path and file name of file to be viewed.</param>
		/// <param name="args">Hashtable of named arguments (can be null).</param>
		/// <remarks>Valid arguments are: "ProjectFile" and "XREFPATH".</remarks>
		public void LaunchViewer(string fileToView, Hashtable args)
		{
			// store file name and view path
			m_fileToView = fileToView;
			// Reset on every call so a project file from an earlier call never picks the settings
			// file name.
			m_projectFile = String.Empty;

			// retrieve varargs and store
			string xrefPath = String.Empty;
			if (args != null)
			{
				if (args.ContainsKey("ProjectFile"))
				{
					// A non-string value becomes null through "as", and then IniFileName falls back
					// to the settings file beside the viewed file.
					m_projectFile = args["ProjectFile"] as string;
				}
				if (args.ContainsKey("XREFPATH"))
				{
					xrefPath = args["XREFPATH"] as string;
				}
			}


            //Validate the file exists
            System.IO.FileInfo fileInfo = new System.IO.FileInfo(fileToView);
			if (! fileInfo.Exists)
            {
                throw new Exception();
            }

			// Lowercased so the extension checks below match names such as ".IAM".
			string file_extn = fileInfo.Extension.ToLower();

			// Find where avwin.exe is installed by checking registry
			string extPath = GetAutovueBinDirPath() + "\\avwin.exe";;


			// The file must exist before the viewer starts, since the command line passes it with
			// -C.
			ProduceIniFile(xrefPath);
			// Build AutoVue Command Line
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			sb.Append("-C ");
			sb.Append(@"""");
			sb.Append(IniFileName);
			sb.Append(@"""");
			sb.Append(' ');
			sb.Append(@"""");
			sb.Append( fileToView );
			sb.Append(@"""");

			// The settings file is already written and the command line built before the viewer
			// check, so a missing viewer still leaves the file on disk.
			if (extPath == null || !System.IO.File.Exists(extPath))
			{
				Connectivity.Common.CommonMessageBox.Show(Connectivity.Explorer.ExtensionHandlerCimmetry.Utilities.ResourceUtil.GetString("noViewerError"),	Utilities.ResourceUtil.GetString("viewError"));
				return;
			} 
			else 
			{
				// Only these three types catch a launch failure and report it; other types let a
				// Win32Exception from Process.Start reach the caller.
				if (file_extn == ".iam" || file_extn == ".ipt" || file_extn == ".idw")
				{
					try
					{
						System.Diagnostics.Process.Start(extPath, sb.ToString());
					}
					catch (System.ComponentModel.Win32Exception ex)
					{
						// The system message holds a %1 placeholder, which is filled with the
						// viewer path.
						Connectivity.Common.CommonMessageBox.Show(ex.Message.Replace("%1", extPath), Utilities.ResourceUtil.GetString("viewError"));
					}
				} 
				else if (file_extn == ".ipj" || file_extn == ".ipn" || file_extn ==  ".ide" || file_extn == ".idv") 
				{
					Connectivity.Common.CommonMessageBox.Show(Connectivity.Explorer.ExtensionHandlerCimmetry.Utilities.ResourceUtil.GetString("cantViewError"),	Utilities.ResourceUtil.GetString("viewError"));
					return;
				} 
				else 
				{
					System.Diagnostics.Process.Start(extPath, sb.ToString());
				}
			}
		}
		#endregion

		/// <summary>
		/// Produce the INI file
		/// </summary>
		/// <param name="xrefPath">XREF path</param>
		private void ProduceIniFile(string xrefPath)
		{
			System.IO.FileInfo fileInfo = new System.IO.FileInfo(IniFileName);
			if (fileInfo.Exists == true)
			{
				// The old file is deleted first, because OpenWrite does not truncate and a shorter
				// new file would keep stale trailing lines.
				fileInfo.Delete();
			}
			System.IO.FileStream oStream = fileInfo.OpenWrite();
			System.IO.StreamWriter oWriter = new System.IO.StreamWriter(oStream);
			
			oWriter.WriteLine("[Disable]");
			oWriter.WriteLine("SystemTray=1");
			
			// Search paths are written only when given; a null path still passes this check and
			// writes an empty XREFPATHS entry.
			if (xrefPath != String.Empty)
			{
				oWriter.WriteLine("[Options]");
				oWriter.Write("XREFPATHS=");
				oWriter.WriteLine(xrefPath);
			}

			oWriter.Close();
			oStream.Close();
		}

		/// <summary>
		/// With a project file, the name is that file's full name plus ".ini" in its folder, so
		/// "C:\p\a.ipj" gives "C:\p\a.ipj.ini"; otherwise it is "avwin.ini" beside the viewed file.
		/// </summary>
		private string IniFileName
		{
			get
			{
				// Build the INI file name and the INI file.
				string projectFileWithoutExtension = String.Empty;
				System.IO.FileInfo fileInfo;
				if (!String.IsNullOrEmpty(m_projectFile))
				{
					fileInfo = new System.IO.FileInfo(m_projectFile);
					projectFileWithoutExtension = fileInfo.Name;
				}
				else
				{
					fileInfo = new System.IO.FileInfo(m_fileToView);
					projectFileWithoutExtension = "avwin";
				}

				string iniFileName =
					fileInfo.DirectoryName + 
					System.IO.Path.DirectorySeparatorChar +
					projectFileWithoutExtension +
					".ini";
				return iniFileName;
			}
		}

		private string GetAutovueBinDirPath()
		{
			// Use this to find where the viewer is installed.
			string subKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\App Paths\\avwin.exe";						
			Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.LocalMachine;				
			try 
			{
				Microsoft.Win32.RegistryKey sk = rk.OpenSubKey(subKey);
				// This is the dir path with the exe
				string path = (string)sk.GetValue("Path");	
				// The registry value holds the directory, so it is returned without any trailing
				// backslash; "C:\a\b\" gives "C:\a\b".
				int indexToLastSlash = path.LastIndexOf("\\");
				if (indexToLastSlash != -1)
				{
					// This returns the dir path without the exe.
					return path.TrimEnd('\\');
				}
				// A value with no backslash gives null, the same result as a missing key.
				return null;
			} 
			catch 
			{   // viewer is not installed yet, will fail later eventually
				// A missing key makes sk null, and the dereference lands here.
				return null;
			}
		}
	}

	public class Utilities
	{
		private static Connectivity.Common.ResourceUtil m_resourceUtil = new Connectivity.Common.ResourceUtil("Connectivity.Explorer.ExtensionHandlerCimmetry.Strings",System.Reflection.Assembly.GetExecutingAssembly());
		public static Connectivity.Common.ResourceUtil ResourceUtil 
		{ 
			get 
			{
				return m_resourceUtil;
			}
		}
	}
}
