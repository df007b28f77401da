// Stands in for the 3D CAD host's application object, its add-in site and the add-in server contract.
using System;
using System.Collections.Generic;

namespace Inventor
{
    /// <summary>The contract an add-in implements; the host activates it with a site.</summary>
    public interface ApplicationAddInServer
    {
        void Activate(ApplicationAddInSite AddInSiteObject, bool FirstTime);
        void Deactivate();
        void ExecuteCommand(int CommandID);
        object Automation { get; }
    }

    /// <summary>What the host hands an add-in on activation.</summary>
    public partial class ApplicationAddInSite
    {
        private readonly Application m_application;

        public ApplicationAddInSite(Application application)
        {
            m_application = application;
        }

        public Application Application
        {
            get { return m_application; }
        }
    }

    public partial class SoftwareVersion
    {
        internal SoftwareVersion(int major, int minor)
        {
            Major = major;
            Minor = minor;
        }

        public int Major { get; private set; }
        public int Minor { get; private set; }
    }

    /// <summary>
    /// The running host. One instance is "running" at a time; <see cref="GetOrCreate"/> is what
    /// creation by ProgID does: it attaches to the running instance or starts a new one.
    /// </summary>
    public partial class Application
    {
        private static Application s_running;

        private readonly Documents m_documents;
        private readonly TransientObjects m_transientObjects = new TransientObjects();
        private readonly ApplicationAddIns m_addIns = new ApplicationAddIns();
        private readonly UserInterfaceManager m_userInterfaceManager = new UserInterfaceManager();
        private readonly CommandManager m_commandManager = new CommandManager();
        private readonly ChangeManager m_changeManager = new ChangeManager();
        private readonly FileLocations m_fileLocations = new FileLocations();
        private bool m_quit;

        public Application()
        {
            m_documents = new Documents(this);
            m_addIns.Add(new DwfTranslatorAddIn());
            s_running = this;
        }

        /// <summary>Creation by ProgID: the running host, else a new one.</summary>
        public static Application GetOrCreate()
        {
            return s_running ?? new Application();
        }

        public SoftwareVersion SoftwareVersion
        {
            get { return new SoftwareVersion(12, 0); }
        }

        public bool SilentOperation { get; set; }
        public bool Visible { get; set; } = true;
        public bool HasQuit { get { return m_quit; } }

        public Documents Documents { get { CheckRunning(); return m_documents; } }
        public _Document ActiveDocument { get { CheckRunning(); return m_documents.Active; } }
        public TransientObjects TransientObjects { get { CheckRunning(); return m_transientObjects; } }
        public ApplicationAddIns ApplicationAddIns { get { CheckRunning(); return m_addIns; } }
        public UserInterfaceManager UserInterfaceManager { get { CheckRunning(); return m_userInterfaceManager; } }
        public CommandManager CommandManager { get { CheckRunning(); return m_commandManager; } }
        public ChangeManager ChangeManager { get { CheckRunning(); return m_changeManager; } }
        public FileLocations FileLocations { get { CheckRunning(); return m_fileLocations; } }

        /// <summary>Closes every document and ends the session; later calls throw.</summary>
        public void Quit()
        {
            CheckRunning();
            m_documents.CloseAll();
            m_quit = true;
            if (s_running == this)
                s_running = null;
        }

        private void CheckRunning()
        {
            if (m_quit)
                throw new InvalidOperationException("The application has quit.");
        }
    }

    /// <summary>Project (.ipj) and search paths; shared by every application and server object.</summary>
    public partial class FileLocations
    {
        private static string s_fileLocationsFile = string.Empty;

        /// <summary>The active project file; it must exist (empty: none, the host's default).</summary>
        public string FileLocationsFile
        {
            get { return s_fileLocationsFile; }
            set
            {
                if (value == s_fileLocationsFile)
                    return; // the active project again (also none): nothing changes
                if (!string.IsNullOrEmpty(value) && !System.IO.File.Exists(value))
                    throw new ArgumentException("Project file not found: " + value);
                s_fileLocationsFile = value ?? string.Empty;
            }
        }
    }
}
