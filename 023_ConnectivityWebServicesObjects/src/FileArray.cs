/*
 * Wraps each inner list of server files as one serializable entry, giving the web layer an array
 * of file arrays.
 */
using Connectivity.Document.Objects;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FileArray.
	/// </summary>
	[XmlType(TypeName = "FileArray")]
	public class FileArray
	{
		public Objects.File[] Files;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FileArray() 
		{
		}

		public FileArray(File[] files) 
		{
			Files = files;
		}

		/// <summary>
		/// Null or empty input gives null. Each element must be an ArrayList of server files. An
		/// empty inner list leaves that entry's Files null, because File.SetArray returns null for
		/// it.
		/// </summary>
		public static void SetArray(out FileArray[] fileArrays, System.Collections.ArrayList fileArrayList)
		{
			fileArrays = null;
			if (fileArrayList != null && fileArrayList.Count > 0) 
			{
				fileArrays = new FileArray[fileArrayList.Count];
				for (int i=0; i<fileArrayList.Count; i++)
				{
					File[] internalArr;
					File.SetArray(
						out internalArr, 
						(System.Collections.ArrayList)fileArrayList[i]);
					fileArrays[i] = new FileArray(
						internalArr);
				}
			}
		}
	}
}
