using System.Collections;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	///   Web object for FileFolder
	/// </summary>
	[System.Xml.Serialization.XmlType("FileFolder")]
	public class FileFolder
	{
        [System.Xml.Serialization.XmlElement(ElementName = "Folder")]
        public Folder m_folder;

		[System.Xml.Serialization.XmlElement(ElementName="File")]
		public File m_file;

		/// <summary>
		///   Default Constructor
		/// </summary>
		public FileFolder()
		{
		}

		/// <summary>
		///   Constructor
		/// </summary>
		public FileFolder(Document.Objects.Folder folder, Document.Objects.File file)
		{
			Set(folder, file);
		}

		/// <summary>
		///   This will fill the object according to the specified service
		///   object
		/// </summary>
        /// <param name="folder"></param>
        /// <param name="file"></param>
		public void Set(Document.Objects.Folder folder, Document.Objects.File file)
		{
            // Folder is converted before File, so a failure in the folder conversion stops the
            // file from being set.
            m_folder = new Folder(folder);
			m_file = new File(file);
		}

        /// <summary>
        ///   This will set a webFileFolder array from server folder and
        ///   file lists
        /// </summary>
        /// <param name="webFileFolders"></param>
        /// <param name="svrFolderList"></param>
        /// <param name="svrFileList"></param>
        public static void SetArray(out FileFolder[] webFileFolders,
            ArrayList svrFolderList,
            ArrayList svrFileList)
        {
            // Stays null unless both lists are non-null, equal in length and non-empty; for
            // example 3 folders and 2 files give null, not a partial array.
            webFileFolders = null;

            if (svrFolderList != null
                && svrFileList != null
                && svrFolderList.Count == svrFileList.Count
                && svrFileList.Count > 0)
            {
                webFileFolders = new FileFolder[svrFileList.Count];

                for (int i = 0; i < svrFileList.Count; i++)
                {
                    // Folder i is paired with file i, so both lists must be built in the same
                    // order; a non-Folder or non-File element makes the cast throw.
                    webFileFolders[i] = new FileFolder((Document.Objects.Folder) svrFolderList[i],
                        (Document.Objects.File) svrFileList[i]);
                }
            }
        }
	}

	[System.Xml.Serialization.XmlType("FileFolderArray")]
	public class FileFolderArray
    {
		/// <summary>
		/// Can be null when SetArray found mismatched or empty lists.
		/// </summary>
		public FileFolder[] FileFolders;

        public FileFolderArray()
        {
        }

        public FileFolderArray(FileFolder[] fileFolders)
        {
			FileFolders = fileFolders;
        }
    }
}
