/*
 * Converts server folders into an XML-attribute web Folder. FolderArray wraps a Folder[] so that a
 * list of folder lists can become a jagged, serializable structure. Folder.SetArray converts one
 * ArrayList of server folders. FolderArray.SetArray calls it once for each inner ArrayList of an
 * outer list.
 */
using System;
using System.Xml.Serialization;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for Folder.
	/// </summary>
	[XmlType("Folder")]
	public class Folder
	{
		/// <summary>
		/// Both ids default to -1 and the creation time defaults to DateTime.MinValue; these are
		/// the values a placeholder Folder reports.
		/// </summary>
		[XmlAttribute(AttributeName="Id")] public long m_id = -1;
		[XmlAttribute(AttributeName="ParId")] public long m_parentId = -1;
		[XmlAttribute(AttributeName="Name")] public string m_folderName;
		[XmlAttribute(AttributeName="FullName")] public string m_fullName;
		[XmlAttribute(AttributeName="CreateDate")] public DateTime m_createTime = DateTime.MinValue;
		[XmlAttribute(AttributeName="CreateUserId")] public long m_createUserId;
		[XmlAttribute(AttributeName="IsAct")] public bool m_isActive;
		[XmlAttribute(AttributeName="IsLib")] public bool m_isLibrary;
		[XmlAttribute(AttributeName="CreateUserName")] public string m_createUserName;
		[XmlAttribute(AttributeName="NumClds")] public int m_numChildren;
		[XmlAttribute(AttributeName="FullUncName")] public string m_fullUncName;
		[XmlAttribute(AttributeName="Cloaked")] public bool m_cloaked;

		public Folder()
		{

		}

		public Folder(Connectivity.Document.Objects.Folder srvSideFolder)
		{
			this.Set(srvSideFolder);
		}


		/// <summary>
		/// A null source throws XmlSerializeException. Otherwise all twelve fields are copied, some
		/// from differently named server properties such as FolderId, ChildCount and FullUncPath.
		/// </summary>
		public void Set(Connectivity.Document.Objects.Folder srvSideFolder)
		{
			if(srvSideFolder == null)
			{
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.Folder));
			}

			m_id = srvSideFolder.FolderId;
			m_fullName = srvSideFolder.FullName;
			m_folderName = srvSideFolder.FolderName;
			m_parentId = srvSideFolder.ParentId;
			m_createTime = srvSideFolder.CreateDate;
			m_createUserId = srvSideFolder.CreateUserId;
			m_isActive = srvSideFolder.Active;
			m_isLibrary = srvSideFolder.Library;
			m_createUserName = srvSideFolder.CreateUserName;
			m_numChildren = srvSideFolder.ChildCount;
			m_fullUncName = srvSideFolder.FullUncPath;
			m_cloaked = srvSideFolder.Cloaked;
		}		
		

		/// <summary>
		/// A null or empty list leaves the out array null. Unlike BOM.SetArray, a null element does
		/// not leave a null slot. Each element that is not null must be a server Folder, or the
		/// cast throws.
		/// </summary>
		public static void SetArray(out Folder[] folderArr, System.Collections.ArrayList folderArrList)
		{
			folderArr = null;
			
			if(folderArrList != null && folderArrList.Count > 0)
			{
				folderArr = new Folder[folderArrList.Count];
				for(int i=0; i<folderArrList.Count; i++)
				{
					if(folderArrList[i] != null)
					{
						folderArr[i] = new Folder((Connectivity.Document.Objects.Folder) folderArrList[i]);
					}
					else
					{
						folderArr[i] = new Folder();   // Setting to default no objec value
					}					
				}
			}
		}
	}

	/// <summary>
	/// Folders has no XmlArray attribute, so its element names come from the serializer's defaults.
	/// </summary>
	[XmlType("FolderArray")]
	public class FolderArray
	{
		public Folder[] Folders;

		public FolderArray() {}

		public FolderArray(Folder[] array)
		{
			this.Folders = array;
		}

		/// <summary>
		/// Each outer element must be an ArrayList, or the cast throws. An inner list that is null
		/// or empty gives a FolderArray whose Folders is null, never an empty array.
		/// </summary>
		public static void SetArray(out FolderArray[] folderArrayArr, System.Collections.ArrayList folderArrayArrList)
		{
			folderArrayArr = null;

			if(folderArrayArrList != null && folderArrayArrList.Count > 0)
			{
				folderArrayArr = new FolderArray[folderArrayArrList.Count];
				for(int i=0; i<folderArrayArrList.Count; i++)
				{
					Folder[] foldersArr;
					Folder.SetArray(out foldersArr, (System.Collections.ArrayList) folderArrayArrList[i]);

					folderArrayArr[i] = new FolderArray(foldersArr);
				}
			}
		}
	} // end class
}
