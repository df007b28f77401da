using System.Collections;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	///   Web object for FilePath
	/// </summary>
	[System.Xml.Serialization.XmlType("FilePath")]
	public class FilePath
	{
		[System.Xml.Serialization.XmlElement(ElementName="File")]
		public File m_file;

		[System.Xml.Serialization.XmlAttribute(AttributeName="Path")]
		public string m_path;

		/// <summary>
		///   Default Constructor
		/// </summary>
		public FilePath()
		{
		}

		/// <summary>
		///   Constructor
		/// </summary>
		public FilePath(Document.Objects.File file, string path)
		{
			Set(file, path);
		}

		/// <summary>
		///   This will fill the object according to the specified service
		///   object
		/// </summary>
		/// <param name="file"></param>
		/// <param name="path"></param>
		public void Set(Document.Objects.File file, string path)
		{
			// The web File is built from the server file here, so any failure in that conversion
			// surfaces from this constructor.
			m_file = new File(file);
			m_path = path;
		}

        /// <summary>
        ///   This will set an array of web objects from an array of server
		///   objects
        /// </summary>
        /// <param name="verPathArr"></param>
        /// <param name="fileList"></param>
        /// <param name="pathList"></param>
        public static void SetArray(out FilePath[] verPathArr, ArrayList fileList, ArrayList pathList)
        {
            // Left null when either list is null, the counts differ or both are empty, so callers
            // get null rather than a zero-length array.
            verPathArr = null;

			if (fileList != null
				&& pathList != null
				&& fileList.Count == pathList.Count
                && fileList.Count > 0)
            {
				verPathArr = new FilePath[fileList.Count];

                for (int i = 0; i < fileList.Count; i++)
                {
					// Each file is paired with the path at the same index, so the lists must stay
					// in matching order; an element of the wrong type makes the cast throw.
					verPathArr[i] = new FilePath(
						(Document.Objects.File) fileList[i],
						(string) pathList[i]);
                }
            }
        }
	}

	[System.Xml.Serialization.XmlType("FilePathArray")]
	public class FilePathArray
    {
		/// <summary>
		/// Serialized as-is; null is allowed and comes from SetArray when there is nothing to pair.
		/// </summary>
		public FilePath[] FilePaths;

        public FilePathArray()
        {
        }

        public FilePathArray(FilePath[] paths)
        {
			FilePaths = paths;
        }
    }
}
