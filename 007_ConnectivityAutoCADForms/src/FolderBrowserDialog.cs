namespace Connectivity.AutoCAD.Forms
{
    //This class was created to handle Os dependent folderbrowserdialog
    /// <summary>
    /// This is a wrapper of the .NET Framework's  FolderBrowserDialog to handle
    /// binary compatibilty issues with the way the class is implemented in Vista and previous versions of Windows.
    /// Since Vault and VDF deploy just one build, we should not compile with the Vista version of the windows
    /// forms object as it is incompatiable with Windows XP and lower. 
    /// </summary>
    public class FolderBrowserDialog
    {
        /// <summary>
        /// One dialog instance per wrapper; settings written through the setters persist across
        /// repeated ShowDialog calls.
        /// </summary>
        private System.Windows.Forms.FolderBrowserDialog m_folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();

        /// <summary>
        /// Constructor
        /// </summary>
        public FolderBrowserDialog()
        {
        }

        /// <summary>
        /// Wrapper of the FolderBrowserDialog.ShowNewFolderButton property
        /// </summary>
        public bool ShowNewFolderButton
        {
            // Write-only: there is no getter, so callers cannot read the value back through this
            // wrapper.
            set
            {
                m_folderBrowserDialog.ShowNewFolderButton = value;
            }
        }

        /// <summary>
        /// Wrapper of the FolderBrowserDialog.Description property
        /// </summary>
        public string Description
        {
            // Write-only like ShowNewFolderButton; set it before ShowDialog for it to show.
            set
            {
                m_folderBrowserDialog.Description = value;
            }
        }

        /// <summary>
        /// Wrapper of the FolderBrowserDialog.SelectedPath property
        /// </summary>
        public string SelectedPath
        {
            // After ShowDialog returns OK this holds the folder the user chose; setting it
            // beforehand sets the starting folder.
            get
            {
                return m_folderBrowserDialog.SelectedPath;
            }

            set
            {
                m_folderBrowserDialog.SelectedPath = value;
            }
        }

        /// <summary>
        /// Wrapper of the FolderBrowserDialog.ShowDialog() method
        /// </summary>
        /// <returns></returns>
        public System.Windows.Forms.DialogResult ShowDialog()
        {
            // Modal call that blocks until the user closes the folder picker.
            return m_folderBrowserDialog.ShowDialog();
        }
    }
}
