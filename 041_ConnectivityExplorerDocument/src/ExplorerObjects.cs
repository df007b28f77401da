using System;
using System.Collections;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Document
{
	/// <summary>A vault folder as the explorer shows it (a navigation node).</summary>
	public class DocFolder : Folder, IExplorerObject, IExplorerTreenode
	{
		public DocFolder(ServerState serverState, Connectivity.Services.Document.Folders folderService)
			: base(serverState, folderService)
		{
		}

		public string DisplayName
		{
			get { return IsVaultRoot ? "$" : Name; }
		}

		public int GetImageIndex(ImageType type)
		{
			return DocumentImages.GetImageIndex(type == ImageType.Open ? DocumentImages.ImageIds16.FolderOpen : DocumentImages.ImageIds16.Folder);
		}

		public void RefreshState()
		{
			Folder refreshed = Folders.GetFolder(Id);
			if (refreshed != null)
				RefreshStateInternal(refreshed);
		}
	}

	/// <summary>A vault file as the explorer shows it (a row of the folder's file list).</summary>
	public class DocFile : File, IExplorerObject
	{
		public DocFile(ServerState serverState, Connectivity.Services.Document.Files fileServices)
			: base(serverState, fileServices)
		{
		}

		public int GetImageIndex(ImageType type)
		{
			return DocumentImages.GetImageIndex(DocumentImages.ForFile(this));
		}

		/// <summary>Re-reads the file (its latest version and check-out state) from the server.</summary>
		public void RefreshState()
		{
			File refreshed = Files.GetFileByMasterId(MasterId);
			if (refreshed != null)
				ResetServerState(refreshed);
		}
	}

	/// <summary>The vault itself: the place "everywhere" for searches.</summary>
	public class Vault : IExplorerObject
	{
		public Vault(string name)
		{
			Name = name;
		}

		public string Name { get; private set; }

		public int GetImageIndex(ImageType type)
		{
			return DocumentImages.GetImageIndex(DocumentImages.ImageIds16.Vault);
		}

		public void RefreshState()
		{
		}
	}

	/// <summary>A folder of saved searches; it lists the object types searched in it.</summary>
	public class SaveSearchFolder : IExplorerTreenode
	{
		private readonly ArrayList m_types = new ArrayList();

		public string DisplayName
		{
			get { return "Saved Searches"; }
		}

		public void AddType(Type type)
		{
			if (!m_types.Contains(type))
				m_types.Add(type);
		}

		public ArrayList Types
		{
			get { return ArrayList.ReadOnly(m_types); }
		}
	}
}
