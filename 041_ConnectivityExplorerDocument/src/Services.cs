/*
 * Gives the rest of the explorer static access to the signed-in vault's document service, split
 * into file, folder, file version and vault-setting helpers. Every helper goes through
 * DocumentServices.Service. That property reads the connection's current security context on each
 * call and builds a new service whenever the context differs from the cached one, so callers never
 * hold a service of their own. The service is built with ExplorerFactory, so folders and files it
 * creates through the factory interfaces are DocFolder and DocFile instances.
 */
using System;
using System.Collections;
using System.IO;
using Connectivity.Application.VaultBase;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;
using DocService = Connectivity.Services.Document.Service<Connectivity.Services.Document.Purge.Restriction>;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// The signed-in vault's document services, built once per sign-in (per security context)
	/// with the explorer's factory, so folders and files come back as explorer objects.
	/// </summary>
	internal static class DocumentServices
	{
		/// <summary>
		/// Cached together with the context it was built for. The two fields always change as a
		/// pair.
		/// </summary>
		private static DocService m_service;
		private static SecurityContext m_context;

		public static DocService Service
		{
			get
			{
				// Read on every access, so a sign-out or a new sign-in is noticed at the next
				// call.
				SecurityContext context = VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext;
				if (context == null)
					throw new InvalidOperationException("Not signed in.");
				// Rebuilds on first use, or after a sign-in brings a different context. A repeat
				// call under the same context reuses the cached service.
				if (m_service == null || m_context != context)
				{
					// Each rebuilt service gets its own factory instance.
					m_service = new DocService(new ExplorerFactory(), context);
					m_context = context;
				}
				return m_service;
			}
		}
	}

	/// <summary>File calls of the signed-in vault.</summary>
	public static class Files
	{
		public static ArrayList GetProperties(long[] fileVersionIds, long[] propertyIds)
		{
			return DocumentServices.Service.FileServices.GetProperties(fileVersionIds, propertyIds);
		}

		public static ArrayList GetAllPropertyDefinitions()
		{
			return DocumentServices.Service.FileServices.GetAllPropertyDefinitions();
		}

		public static File GetFileByVersionId(long versionId)
		{
			return DocumentServices.Service.FileServices.GetFileByVersionId(versionId);
		}

		public static File GetFileByMasterId(long masterId)
		{
			return DocumentServices.Service.FileServices.GetFileByMasterId(masterId);
		}

		public static ArrayList GetFileVersions(File file)
		{
			return DocumentServices.Service.FileServices.GetFileVersions(file);
		}

		public static File.Property.Definition FindPropertyDefinition(string propSetId, string propId, string dataType)
		{
			return DocumentServices.Service.FileServices.FindPropertyDefinition(propSetId, propId, dataType);
		}
	}

	/// <summary>Folder calls of the signed-in vault.</summary>
	public static class Folders
	{
		public static Folder GetRootFolder()
		{
			return DocumentServices.Service.FolderServices.GetRootFolder();
		}

		public static Folder GetFolder(long folderId)
		{
			return DocumentServices.Service.FolderServices.GetFolder(folderId);
		}

		public static Folder GetFolderByPath(string path)
		{
			return DocumentServices.Service.FolderServices.GetFolderByPath(path);
		}

		public static bool FolderPathExists(string path)
		{
			return DocumentServices.Service.FolderServices.FolderPathExists(path);
		}

		public static ArrayList GetFolders(Folder parent, bool recurse)
		{
			return DocumentServices.Service.FolderServices.GetFolders(parent, recurse);
		}

		/// <summary>
		/// ProjectFileTools passes a single folder and reads only the first list of the array.
		/// </summary>
		public static ArrayList[] GetLatestFileVersions(Folder[] folders, File.Attributes attributes)
		{
			return DocumentServices.Service.FolderServices.GetLatestFileVersions(folders, attributes);
		}

		public static File AddFile(Folder folder, string path, string comment, long[] dependFileIds, string[] dependSources,
			long[] attachFileIds, string[] attachSources, BOMData bomData,
			Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification fileClass, bool hidden)
		{
			// Passes every argument through unchanged.
			return DocumentServices.Service.FolderServices.AddFile(folder, path, comment, dependFileIds, dependSources, attachFileIds, attachSources, bomData, fileClass, hidden);
		}

		public static Folder AddFolder(Folder parent, string name)
		{
			// Fixes the third argument of the service call to false, so callers here cannot set
			// it.
			return DocumentServices.Service.FolderServices.AddFolder(parent, name, false);
		}
	}

	/// <summary>File version calls of the signed-in vault.</summary>
	public static class FileVersions
	{
		public static ArrayList GetFileVersionsByIDs(long[] ids)
		{
			return DocumentServices.Service.FileVersionServices.GetFileVersionsByIDs(ids);
		}

		public static ArrayList[] GetDependencyAssociations(FileVersion[] fileVersions, FileVersion.DependencyRelationEnum relations, bool recurse, bool getLatest, File.Attributes attributes)
		{
			return DocumentServices.Service.FileVersionServices.GetDependencyAssociations(fileVersions, relations, recurse, getLatest, attributes);
		}

		public static ArrayList[] GetPathAssociations(FileVersion[] fileVersions, FileVersion.DependencyRelationEnum relations, bool recurse, bool getLatest, File.Attributes attributes)
		{
			return DocumentServices.Service.FileVersionServices.GetPathAssociations(fileVersions, relations, recurse, getLatest, attributes);
		}
	}

	/// <summary>Vault-wide settings.</summary>
	public static class KnowledgeVaults
	{
		public static bool GetEnforceWorkingFolder()
		{
			return DocumentServices.Service.KnowledgeVaultServices.GetEnforceWorkingFolder();
		}
	}

	/// <summary>Makes the vault's folders and files as explorer objects (DocFolder, DocFile).</summary>
	public class ExplorerFactory : Factory, Folder.IFactory, File.IFactory
	{
		/// <summary>
		/// Implemented explicitly, so this method is reachable only through Folder.IFactory, not on
		/// an ExplorerFactory reference.
		/// </summary>
		Folder Folder.IFactory.Create(ServerState serverState, Connectivity.Services.Document.Folders folderService)
		{
			return new DocFolder(serverState, folderService);
		}

		/// <summary>
		/// Also explicit; the document service reaches it through File.IFactory.
		/// </summary>
		File File.IFactory.Create(ServerState serverState, Connectivity.Services.Document.Files fileServices)
		{
			return new DocFile(serverState, fileServices);
		}
	}
}
