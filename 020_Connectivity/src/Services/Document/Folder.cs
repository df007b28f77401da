using System;
using System.Collections;
using Connectivity.Proxies.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
namespace Connectivity.Services.Document
{
	/// <summary>
	/// This class represents a Document Management Folder.
	/// </summary>
	public class Folder
	{
		/// <summary>
		/// FullName of the vault root; every absolute folder path starts with this specifier.
		/// </summary>
		private const string VaultRoot = "$";

		private Folders m_folderService;

		private Connectivity.Proxies.Document.DocumentServiceProxy.Folder m_serverState;

		private Folder m_parentFolder;

		/// <summary>
		/// Reads serverState.Folder, so the wrapper's Folder must not be null.
		/// </summary>
		protected internal Folder(
			ServerState serverState,
			Folders folderService)
		{
			m_folderService = folderService;
			RefreshStateInternal (serverState.Folder);
		}

		/// <summary>
		/// Builds through the service's FolderFactory, so derived folder types can be supplied.
		/// Clone goes through here as well.
		/// </summary>
		public static Folder Create(
			Connectivity.Proxies.Document.DocumentServiceProxy.Folder serverState,
			Folders folderService)
		{
			Connectivity.Services.Document.Folder.IFactory factory = folderService.FolderFactory;
			return factory.Create(new ServerState (serverState), folderService);
		}

		internal Folder Clone()
		{
			return Create (m_serverState, m_folderService);
		}

		private void RefreshStateInternal(Connectivity.Proxies.Document.DocumentServiceProxy.Folder serverState)
		{
			m_serverState = serverState;
			// Clears the cached parent whenever the state is replaced, so GetParentFolder fetches
			// it again.
			m_parentFolder = null;
		}

		protected void RefreshStateInternal(Services.Document.Folder refreshedFolder)
		{
			RefreshStateInternal (refreshedFolder.m_serverState);
		}

		//------------------------------------------------------------
		public override bool Equals(object obj)
		{
			if (obj == null || obj.GetType() != this.GetType())
				{ return false; }

			// Equality rests on Id alone. Two folders of the same runtime type with equal Id are
			// equal even when their other state differs.
			return ((Folder)obj).Id == this.Id;
		}

		//------------------------------------------------------------
		public override int GetHashCode()
		{
			return this.Id.GetHashCode();
		}

		//------------------------------------------------------------
		public override string ToString()
		{
			return this.Name;
		}

		//------------------------------------------------------------
		protected void SetParentFolder (Services.Document.Folder parentFolder)
		{
			m_parentFolder = parentFolder;
		}

		//------------------------------------------------------------
		public Services.Document.Folder GetParentFolder()
		{
			// A ParentId of -1 marks a folder with no parent.
			if (this.ParentId == -1)	{ return null; }

			// Refetches when nothing is cached or the cached parent's Id no longer matches
			// ParentId.
			if (m_parentFolder == null || m_parentFolder.Id != this.ParentId)
			{
				m_parentFolder = m_folderService.GetFolder (this.ParentId);
			}

			return m_parentFolder;
		}

		//------------------------------------------------------------
		/// <summary>
		/// creates a a new subFolder
		/// </summary>
		/// <param name="name">
		/// new folder name. can be relative (just name) or absolute (start with '$/').
		/// a relative path is added to this folder.
		/// an absolute path is added to vault root folder
		/// </param>
		/// <param name="isLib">
		/// Should be true in the root folder of the library, and false in any subfolder of the library.
		/// There must be exactly one root library folder per library</param>
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		/// <exception cref="Connectivity.Proxies.Document.DmsAlreadyExistsException">.</exception>
		public Services.Document.Folder AddFolder (string name, bool isLib)
		{
			Services.Document.Folder newFolderInstance = m_folderService.AddFolder(
				this,
				name,
				isLib);

			if (null != newFolderInstance)
			{
				// Updates the local child count at once, so NumberOfChildren reflects the add
				// without a refresh.
				++m_serverState.NumClds;	// parent numChild incr immed regardless of newFolderInstance childCount 
			}

			return newFolderInstance;
		}

		/// <summary>
		/// updates this folder displayName to a new name or changes its uncName remotely for multi-site.
		/// </summary>
		/// <param name="newName">
		/// new name of this project folder.
		/// name may not be absolute - names names can not have slashes '/'. 
		/// </param>
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		/// <exception cref="Connectivity.Proxies.Document.DmsAlreadyExistsException">.</exception>
		public Folder UpdateFolderName(string newName)
		{
			Services.Document.Folder updatedFolder = m_folderService.UpdateFolderName(
				this,
				newName);

			if (updatedFolder != null)
			{
				// updatedFolder references the same ServerState as this, so we have to copy
				// the contents of updatedFolder to this
				m_serverState.Name = updatedFolder.m_serverState.Name;
				// All three names are copied because a rename changes the full paths along with
				// the display name.
				m_serverState.FullName = updatedFolder.m_serverState.FullName;
				m_serverState.FullUncName = updatedFolder.m_serverState.FullUncName;

				return this;
			}
			else
			{
				return null;
			}
		}

		//------------------------------------------------------------
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetFolders()
		{
			return m_folderService.GetFolders(this, false);
		}

		//------------------------------------------------------------
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetFolders(bool recurse)
		{
			return m_folderService.GetFolders(this, recurse);
		}

		//------------------------------------------------------------
		/// <param name="fileAttribs">
		/// selects normal or hidden files.
		/// </param>
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetFiles(Services.Document.File.Attributes fileAttribs)
		{
			return m_folderService.GetFiles(this, fileAttribs);
		}

		//------------------------------------------------------------
		/// <param name="fileAttribs">
		/// selects normal or hidden files.
		/// </param>
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetLatestFileVersions( Services.Document.File.Attributes fileAttribs)
		{
			return m_folderService.GetLatestFileVersions(this, fileAttribs);
		}

		//------------------------------------------------------------
		/// <remarks>
		/// Throws an exception if invoked by user with no delete permissions, or when:
		///   - the folder is not empty
		///   - the folder is a library root folder
		/// </remarks>
		/// <param name="bUnconditional">
		/// unconditionally delete this folder made in other site.
		///   false !bUnconditional fails if this folder has child files or folders.
		///   true bUnconditional will ignore local file, folder, and field errors
		///        and remotely delete the folder and its children files
		///        and folders and files their old versions.
		/// </param>
		public void Delete (bool bUnconditional)
		{
			// The false path fails if the folder has children. The true path deletes remotely,
			// including children and old versions.
			if (!bUnconditional)	// false !bUnconditional fails if this folder has child files or folders.
				{ m_folderService.DeleteFolder(this); }
			else									// true bUnconditional will ignore local file, folder, and field errors
				{ m_folderService.DeleteFolderUnconditional (this); }
		}

		//------------------------------------------------------------
		/// <remarks>
		/// Invokers must have the permissions to access and modify the given file.
		/// </remarks>
		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public void DeleteFile(Services.Document.File file, bool bUnconditional)
		{
			if (!bUnconditional)
				{ m_folderService.DeleteFile(this, file); }
			else
				{ m_folderService.DeleteFileUnconditional(this, file); }
		}

		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetDeleteRestrictions()
		{
			return m_folderService.GetFolderDeleteRestrictions(this);
		}

		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public ArrayList GetRenameRestrictions (string newName)
		{
			return m_folderService.GetFolderRenameRestrictions(this, newName);
		}

		/// <exception cref="Connectivity.Proxies.Document.DmsWebserviceCallException">.</exception>
		public Folder GetFolderByPath(string folderPath)
		{
			// Calls the service directly, so the path is not resolved relative to this folder.
			return m_folderService.GetFolderByPath(folderPath);
		}

		//------------------------------------------------------------
		public bool UpdateFolderUNCPath (string uncPath)
		{
			return m_folderService.UpdateFolderUNCPath (
				this,
				uncPath);
		}

		public Services.Document.File AddFile(
			string fullPathFileName,
			string comment,
			long[] dependFileIds,
			string[] dependSources,
			long[] attachFileIds,
			string[] attachSources,
			BOMData bomData,
			Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification fileClass,
			bool hidden)
		{
			return m_folderService.AddFile (
				this,
				fullPathFileName,
				comment,
				dependFileIds,
				dependSources,
				attachFileIds,
				attachSources,
				bomData,
				fileClass,
				hidden);
		}

		/// <summary>
		///  Folder display name and maybe unc name.
		/// </summary>
		public string Name
		{
			get { return m_serverState.Name; }
		}

		/// <summary>
		///  Absolute name with vault specifier and children concatenated.
		/// </summary>
		/// <example>"$/projects/mySubProject" </example>
		public string FullName
		{
			get { return m_serverState.FullName; }
		}

		/// <summary>
		///  folder id.
		/// </summary>
		public long Id
		{
			get { return m_serverState.Id; }
		}

		/// <summary>
		///  parent folder id.
		/// </summary>
		public long ParentId
		{
			get { return m_serverState.ParId; }
		}

		/// <summary>
		///  Should be true in the root folder of the library, and false in any subfolder of the library.
		///  There must be exactly one root library folder per library.
		/// </summary>
		public bool IsLibrary
		{
			get { return m_serverState.IsLib; }
		}

		/// <summary>
		///  Whether this folder (not the parent library) is cloaked from view of the given user.
		/// </summary>
		public bool Cloaked
		{
			get { return m_serverState.Cloaked; }
		}

		/// <summary>
		///  numClds.
		/// </summary>
		public int NumberOfChildren
		{
			get { return m_serverState.NumClds; }
		}
		
		/// <summary>
		///  Id of the user who created this folder.
		/// </summary>
		public long CreateUserId
		{
			get { return m_serverState.CreateUserId; }
		}

		/// <summary>
		///  Name of the user who created this folder.
		/// </summary>
		public string CreateUserName
		{
			get { return m_serverState.CreateUserName; }
		}

		/// <summary>
		///  Full UNC name of this folder.
		/// </summary>
		public string FullUncName
		{
			get { return m_serverState.FullUncName; }
		}

		//------------------------------------------------------------
		/// <summary>
		///  Reports whether this is the vault root.
		/// </summary>
		public bool IsVaultRoot
		{
			get
			{
				// Exact string match, so only a FullName of exactly "$" counts as the root.
				return this.FullName == VaultRoot;
			}
		}

		public class DeleteRestriction
		{
			public enum Reason
			{
				/// <summary>
				/// Numbering starts at 1 to match the server codes listed on Code.
				/// </summary>
				HasDependents = 1,
				IsCheckedOut,
				RootFolder,
				Linked,
				Attached,
				FileIsLabeled,
				FileIsLocked,
				FileIsAttachedToChangeOrder,
				FileIsAttachedToForumMessage
			}

			private Connectivity.Proxies.Document.DocumentServiceProxy.FolderDelRestric m_serverState;

			internal DeleteRestriction(Connectivity.Proxies.Document.DocumentServiceProxy.FolderDelRestric state)
			{
				m_serverState = state;
			}

			protected DeleteRestriction()
			{
			}

			/// <value>
			///   hasDependPaths = 1
			///   isCheckedOut = 2
			///   rootFolder = 3
			///   hasLinks = 4
			///   hasAttaches = 5
			///   hasLabelPaths = 6
			///   hasLockPaths =7
			///   hasChangeOrderAttaches = 8
			///   hasForumMessageAttaches = 9
			/// </value>
			public Reason Code
			{
				// Unchecked cast; a server code outside 1 to 9 gives an unnamed Reason value.
				get { return (Reason) m_serverState.Code; }
			}

			public string Info
			{
				// Info2 holds the message and Info the file, so the mapping is crossed on purpose.
				// RenameFactoryRestriction fills them the same way.
				get { return m_serverState.Info2; }
			}

			public string File
			{
				get { return m_serverState.Info; }
			}

			public bool CanOverride
			{
				get
				{
					// Only HasDependents, IsCheckedOut, FileIsLabeled and FileIsLocked can be
					// overridden. Unknown codes count as overridable too.
					return m_serverState.Code != (int) Reason.RootFolder &&
						m_serverState.Code != (int) Reason.Linked &&
						m_serverState.Code != (int) Reason.Attached &&
						m_serverState.Code != (int) Reason.FileIsAttachedToChangeOrder &&  
						m_serverState.Code != (int) Reason.FileIsAttachedToForumMessage;  
				}
			}

			internal Connectivity.Proxies.Document.DocumentServiceProxy.FolderDelRestric ServerState
			{
				get { return m_serverState; }
				set { m_serverState = value; }
			}
		}

		public class RenameFactoryRestriction : Services.Document.Folder.DeleteRestriction
		{
			public RenameFactoryRestriction (string folderName, string message)
			{
				Connectivity.Proxies.Document.DocumentServiceProxy.FolderDelRestric state = new Connectivity.Proxies.Document.DocumentServiceProxy.FolderDelRestric();
				// Uses the Linked code, so CanOverride is always false for a rename restriction
				// built here.
				state.Code = (int) Reason.Linked;
				state.Info = folderName;
				state.Info2 = message;

				this.ServerState = state;
			}
		}

		//------------------------------------------------------------
		/// <summary>
		/// Interface for creating an instance of a Folder or a derived class with the ability to add functionality to a Folder.
		/// </summary>
		public interface IFactory
		{
			Services.Document.Folder Create(ServerState serverState, Folders folderService);
		}

	}
}
