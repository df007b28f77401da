using System;

namespace Connectivity.Document.Objects
{
	/// <summary>
	/// This is the Folder class.  It contains data about a Folder.
	/// </summary>
	public class Folder : Connectivity.Core.Objects.Entity
	{
		private string m_folderName;
		private bool m_library;
		private string m_fullUncPath;
		private string m_fullName;
		private long m_parentId;
		private int m_childCount;
		private bool m_cloaked;

		/// <summary>
		/// This is the constructor for the Folder object.
		/// </summary>
		///
		/// <param name="folderId"> The ID of the folder. </param>
		/// <param name="createDate"> The creation date. </param>
		/// <param name="createUserId"> The ID of the user who created it. </param>
		/// <param name="createUserName"> The username of the user who created it. </param>
		/// <param name="active"> Whether or not it is active. </param>
		/// <param name="folderName"> The name of the folder. </param>
		/// <param name="library"> Whether or not it is a Library. </param>
		/// <param name="fullUncPath"> The absolute UNC path from the vault root. </param>
		/// <param name="fullName"> The full normalized name of the folder. </param>
		/// <param name="parentId"> The ID of the parent folder. </param>
		/// <param name="childCount"> The number of children this folder has. </param>
		public Folder(long folderId, DateTime createDate, long createUserId, string createUserName, bool active, string folderName,
			bool library, string fullUncPath, string fullName, long parentId, int childCount) : base (folderId, createDate, createUserId,
			createUserName, active)
		{
			m_folderName = folderName;
			m_library = library;
			m_fullUncPath = fullUncPath;
			m_fullName = fullName;
			m_parentId = parentId;
			m_childCount = childCount;
		}

		/// <summary>
		/// This is the constructor for the Folder object for cloaking.
		/// </summary>
		///
		/// <param name="folderId"> The ID of the folder. </param>
		public Folder(long folderId) : base(folderId, DateTime.MinValue, 0, ObjectResources.CloakedString, true)
		{
			m_cloaked = true;
			m_folderName = ObjectResources.CloakedString;
			m_fullUncPath = ObjectResources.CloakedString;
			m_fullName = ObjectResources.CloakedString;
		}

		/// <summary>
		/// The ID of the Folder.
		/// </summary>
		public long FolderId
		{
			get {return base.EntityId;}
		}

		/// <summary>
		/// The name of the Folder.
		/// </summary>
		public string FolderName
		{
			get {return m_folderName;}
			set
			{
				// Replaces the last occurrence of the old name in FullName. A match at position 0,
				// or no match at all, leaves FullName as it was; for example "/A/B" renamed from
				// "B" to "C" gives "/A/C".
				if (m_folderName != null && m_fullName != null)
				{
					int pos = m_fullName.LastIndexOf(m_folderName);
					if (pos > 0)
					{
						m_fullName = m_fullName.Substring(0,pos) + value;
					}
				}
				m_folderName = value;
			}
		}

		/// <summary>
		/// The ID of the parent folder.
		/// </summary>
		public long ParentId
		{
			get {return m_parentId;}
		}

		/// <summary>
		/// Returns the number of children this folder has.
		/// </summary>
		/// <returns></returns>
		public int ChildCount
		{
			get {return m_childCount;}
		}

		/// <summary>
		/// Returns the full name of all ancestors , separated by "/", including
		/// the name of this folder.
		/// </summary>
		public string FullName
		{
			get {return m_fullName;}
			set {m_fullName = value;}
		}

		/// <summary>
		/// Returns true if the folder is a library.
		/// </summary>
		/// <returns></returns>
		public bool Library
		{
			get {return m_library;}
		}

		/// <summary>
		/// Returns the folder's physical location on the server's file system.
		/// </summary>
		/// <returns></returns>
		public string FullUncPath
		{
			get {return m_fullUncPath;}
			set {m_fullUncPath = value;}
		}

		/// <summary>
		/// Returns true if the folder is cloaked.
		/// </summary>
		/// <returns></returns>
		public bool Cloaked
		{
			get {return m_cloaked;}
		}
	}
}
