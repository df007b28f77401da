/*
 * Base for Inventor print handlers, holding two lazily created Inventor connections: an Apprentice
 * server for reading files and the full application for printing. The first access to the
 * application records the Inventor process it started in PrinterUtil.InventorPID, keyed by handler
 * type. Dispose closes both connections, quits the application and removes that entry. Derived
 * handlers supply Pages, Print and Supports, and call SetProjectFile before opening a file so that
 * the project found for its file version is active.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.BatchPlot;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public abstract class InventorPrintHandler : IPrintHandler, IDisposable
    {
        protected Inventor.ApprenticeServerComponentClass m_inventorApprentice = null;
        protected Inventor.Application m_inventorApp = null;

        /// <summary>
        /// Holds the project that was active when SetProjectFile found a project for the page, or
        /// null when none was found; Print restores it after printing.
        /// </summary>
        protected string m_previousProjectFile = null;

        public InventorPrintHandler()
        {
        }

        protected Inventor.Application InventorApplication {
            get {
                if (m_inventorApp != null) {
                    return m_inventorApp;
                }

                // Processes are listed before and after connecting, so that the one started by
                // GetOrCreate can be identified and recorded.
                Process[] previousInventorProcess = Process.GetProcessesByName("Inventor");
                // Creation by ProgID ("Inventor.Application"): attaches to the running host or starts one.
                m_inventorApp = Inventor.Application.GetOrCreate();

                Process[] allInventorProcess = Process.GetProcessesByName("Inventor");
                // With no Inventor running beforehand, the first process listed is recorded. When
                // GetOrCreate attaches to an instance that is already running, no new process
                // appears and nothing is recorded.
                if (previousInventorProcess.Length == 0) {
                    foreach (Process process in allInventorProcess) {
                        PrinterUtil.InventorPID.Add(this.GetType(),(uint)process.Id);
                        break;
                    }
                } else {
                    // The loop below registers the first process that was not in the earlier
                    // list, which is the one just started.
                    foreach (Process newProcess in allInventorProcess) {
                        bool found = false;
                        foreach (Process oldProcess in previousInventorProcess) {
                            if (newProcess.Id == oldProcess.Id) {
                                found = true;
                                break;
                            }
                        }
                        if (!found) {
                            PrinterUtil.InventorPID.Add(this.GetType(), (uint)newProcess.Id);
                            break;
                        }
                    }
                }
                // Silent operation and a hidden startup dialog keep the automated session from
                // waiting on prompts.
                m_inventorApp.SilentOperation = true;
                m_inventorApp.GeneralOptions.ShowStartupDialog = false;

                return m_inventorApp;
            }
        }

        protected Inventor.ApprenticeServerComponentClass InventorApprentice
        {
            get
            {
                if (m_inventorApprentice != null)
                {
                    return m_inventorApprentice;
                }

                m_inventorApprentice = new Inventor.ApprenticeServerComponentClass();

                return m_inventorApprentice;
            }
        }

        /// <summary>
        /// Every page uses the default preview provider.
        /// </summary>
        public Type GetPlotPreviewProvider(Page page)
        {
            return typeof(DefaultPlotPreviewProvider);
        }

        public Dictionary<FileVersion, List<FileVersion>> GetRelatedFiles(List<FileVersion> files, bool useRelatedDwf)
        {
            return Utilities.GetRelatedFiles(files, useRelatedDwf);
        }

        public Dictionary<FileVersion, List<FileVersion>> GetReferencedFiles(List<FileVersion> files, bool useRelatedDwf)
        {
            return Utilities.GetReferencedFiles(files, useRelatedDwf);
        }
       
        #region IPrintHandler Members

        public abstract void Print(Page setup);

        public abstract bool Supports(PrintHandlerCapabilities cap);

        public abstract List<Page> Pages(FileInfo fi);

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Stops any running command before quitting the application. The fields are set to null,
        /// so a later access creates new connections.
        /// </summary>
        public void Dispose()
        {
            if (m_inventorApprentice != null) {
                m_inventorApprentice.Close();
                m_inventorApprentice = null;
            }
            if (m_inventorApp != null) {
                m_inventorApp.CommandManager.StopActiveCommand();
                m_inventorApp.Quit();
                m_inventorApp = null;
            }
            if (PrinterUtil.InventorPID.ContainsKey(this.GetType())) {
                PrinterUtil.InventorPID.Remove(this.GetType());
            }
        }

        #endregion
             
        protected void SetProjectFile(Page page)
        {
            FileVersion projectFileVersion = null;
            Folder projectFileFolder = null;

            // page is used as a VaultPage; the project search starts from its file version and
            // that file's first parent folder.
            VaultPage vaultPage = page as VaultPage;
            m_previousProjectFile = null;
            ProjectFileTools.FindProjectFileVersion(vaultPage.FileVersion, vaultPage.FileVersion.File.ParentFolders[0], out projectFileVersion, out projectFileFolder);
            if (projectFileFolder != null && projectFileVersion != null)
            {
                m_previousProjectFile = InventorApplication.FileLocations.FileLocationsFile;
                //new vault project
                string workspaceFolder = string.Empty;
                string locationNew = string.Empty;
                // Repository paths lose their first two characters (one when the path is a single
                // character) and switch to backslashes; joined with a name, they give the tail to
                // replace in the local path. For Location "$/Designs/A", file "x.idw", project
                // folder "$/Designs" and project "p.ipj", C:\Work\Designs\A\x.idw becomes
                // C:\Work\Designs\p.ipj.
                int startExactFolder = 2;
                if (page.Location.Length == 1)
                {
                    startExactFolder = 1;
                }
                workspaceFolder = page.Location.Substring(startExactFolder).Replace('/', '\\') + '\\' + page.FileName;
                if (projectFileFolder.FullName.Length == 1)
                {
                    startExactFolder = 1;
                }
                else
                {
                    startExactFolder = 2;
                }
                locationNew = projectFileFolder.FullName.Substring(startExactFolder).Replace('/','\\') + '\\' + projectFileVersion.Name;
                string newProjectFile = page.File.FullName.Replace(workspaceFolder, locationNew);
                // The project switches only if the mapped file exists locally, but
                // m_previousProjectFile has already been set either way.
                if (System.IO.File.Exists(newProjectFile))
                {
                    InventorApplication.FileLocations.FileLocationsFile = newProjectFile;
                }
            }
        }
    }
}
