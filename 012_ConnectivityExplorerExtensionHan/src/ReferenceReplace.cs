namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// This is an immutable pair of old and new reference paths. OldPath is also used as the lookup
    /// key when building the dependency ordering.
    /// </summary>
    public class ReferenceReplace
    {
        private string m_oldPath; // file name of the old reference
        private string m_newPath; // file name of the new reference

        public ReferenceReplace(string oldPath, string newPath)
        {
            m_oldPath = oldPath;
            m_newPath = newPath;
        }

        public string OldPath
        {
            get { return m_oldPath; }
        }

        public string NewPath
        {
            get { return m_newPath; }
        }
    }
}
