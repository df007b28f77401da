/*
 * Wraps document-service calls about file versions: downloading a version, fetching path and
 * dependency associations, child dependency restrictions, BOM data and latest-version paths. Most
 * public methods call BeginCall, then call a static DocumentServiceMethods method with the shared
 * SecurityContext, then wrap the proxy results in Services.Document objects. Those wrappers are
 * built with the FileServices instance given at construction. A null server array becomes an empty
 * ArrayList. The two association methods return an array with one slot per input version, in input
 * order.
 */
using System;
using System.Collections;
using Connectivity.Proxies.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Utils;
namespace Connectivity.Services.Document
{
	sealed public class FileVersions : Server.Base
	{
		/// <summary>
		/// Every FileVersion.Create and BOMData built here receives this Files instance, so the
		/// wrapped results share the caller's file service.
		/// </summary>
		public Files FileServices;

		internal FileVersions(Factory factory, SecurityContext securityContext, Files fileServices): base(factory, securityContext)
		{
			this.FileServices = fileServices;
		}

		public void DownloadFileVersionById(long versionId, string downloadToPath, string fileName, bool downloadIfRemote)
		{
			// BeginCall runs before the server call, so it also runs when the download then
			// throws.
			this.BeginCall(this, EventArgs.Empty);

			DocumentServiceMethods.DownloadFile (this.SecurityContext, versionId, downloadToPath, fileName, downloadIfRemote);
		}

		/// <param name="askToAllowSynch">MultiSite variation specific</param>
		public void DownloadFileVersion (
			Services.Document.FileVersion fileVer,
			string downloadToPath,
			DocumentServiceMethods.IMultiSiteSyncProvider  askToAllowSynch)
		{
			this.BeginCall(this, EventArgs.Empty);

			// The sync prompt is consulted only for a version that is not on site, and only when a
			// provider is given. A null provider downloads without asking. A refusal returns
			// early, with nothing downloaded and OnSite unchanged.
			if (!fileVer.OnSite && askToAllowSynch != null && !askToAllowSynch.AskToAllowSynchWithRemoteSite(fileVer.File, fileVer.Name))
				{ return; }

			// The file is saved under the version's own Name, and remote downloads are always
			// allowed here.
			DocumentServiceMethods.DownloadFile (
				this.SecurityContext,
				fileVer.Id,
				downloadToPath,
				fileVer.Name,
				true);

			// This line is reached only if DownloadFile returns normally; if it throws, OnSite
			// keeps its old value.
			fileVer.OnSite = true;				// now on site
		}

		/// <param name="askToAllowSynch">MultiSite variation specific</param>
		public void DownloadFileVersion (
			Services.Document.FileVersion fileVer,
			string downloadToPath,
			string fileName,
			DocumentServiceMethods.IMultiSiteSyncProvider  askToAllowSynch)
		{
			// This overload does not call BeginCall itself, because DownloadFileVersionById calls
			// it before downloading.
			if (!fileVer.OnSite && askToAllowSynch != null && !askToAllowSynch.AskToAllowSynchWithRemoteSite(fileVer.File, fileVer.Name))
				{ return; }

			// Passes VersionId and the caller's fileName, with downloadIfRemote fixed to true.
			this.DownloadFileVersionById (fileVer.VersionId, downloadToPath, fileName, true);
			fileVer.OnSite = true;				// now on site
		}

		//------------------------------------------------------------
		/// <param name="fileVersions">Any FileVer array.  The index corresponds to the element return not a file id.</param>
		/// <param name="relations">Select filepath relations: none, parent, child, or both.</param>
		/// <param name="recurse">boolean: Recurse associations</param>
		/// <param name="getLatest">boolean: Instead of passed version, use latest version</param>
		/// <param name="fileAttribs">Select file attributes, select normal file which are not hidden.</param>
		public ArrayList[] GetPathAssociations (
			Services.Document.FileVersion[] fileVersions,
			FileVersion.DependencyRelationEnum relations,
			bool recurse,
			bool getLatest,
			File.Attributes fileAttribs)
		{
			// Empty input gives a zero-length result, so no server call is made.
			if (fileVersions.Length <= 0)
				{ return new ArrayList[0]; }
			
			// With no relation, only folder locations are looked up. That lookup takes master ids,
			// so getLatest is forced on.
			if (relations == FileVersion.DependencyRelationEnum.None)
				{ getLatest = true; }
			
			FilePathArray[] allPaths = null;
			long[] ids = new long[fileVersions.Length];

			// ids[i] matches fileVersions[i], and the result slots are later paired with the
			// inputs by that same position.
			if (getLatest)
			{
				int i = 0;
				foreach (Connectivity.Services.Document.FileVersion each in fileVersions)
					{ ids[i++] = each.File.MasterId; }
			}
			else
			{
				int i = 0;
				foreach (Connectivity.Services.Document.FileVersion each in fileVersions)
					{ ids[i++] = each.Id; } 
			}

			// True only when fileAttribs is exactly Hidden; every other value passes false to the
			// server.
			bool useNormalAtts = (fileAttribs == File.Attributes.Hidden ? true : false);

			// One slot per input. A slot stays null if the server returns null or fewer arrays
			// than inputs.
			ArrayList[] fileAssocss = new ArrayList[fileVersions.Length];

			if (relations == FileVersion.DependencyRelationEnum.None)
			{
				// Returns the folders that hold each master id, used to build one path per folder.
				FolderArray[] foldersArrays = DocumentServiceMethods.GetFoldersByFileMasterIds (
					this.SecurityContext,
					ids);

				if (foldersArrays != null)
				{
					// index pairs the nth server array with the nth input version.
					int index = 0;
					foreach (FolderArray foldersArray in foldersArrays)
					{
						fileAssocss[index] = new ArrayList();

						if (foldersArray != null && foldersArray.Folders != null)
						{
							foreach (Connectivity.Proxies.Document.DocumentServiceProxy.Folder each in foldersArray.Folders)
							{
								// Path is folder FullName plus '/' plus the version Name. For
								// example, folder "$/projects" and name "a.ipt" give
								// "$/projects/a.ipt". The input FileVersion object itself is
								// stored, not a new one.
								fileAssocss[index].Add (new Services.Document.FileVersion.Path (
									fileVersions[index],
									each.FullName + '/' + fileVersions[index].Name));
							}
						}

						++index;
					}
				}

				return fileAssocss;
			}
			
			AssociationRelationEnum relation;
			// This is a numeric cast: each DependencyRelationEnum value becomes the
			// AssociationRelationEnum member with the same underlying value.
			relation = (AssociationRelationEnum)relations;

			// The query must match how ids was filled: master ids go to the latest query, version
			// ids to the by-id query.
			if (getLatest)
				{ allPaths = DocumentServiceMethods.GetLatestAssociatedFilePathsByMasterIds (this.SecurityContext, ids, relation, recurse, useNormalAtts); }
			else
				{ allPaths = DocumentServiceMethods.GetAssociatedFilePathsByIds (this.SecurityContext, ids, relation, recurse, useNormalAtts); }

			if (allPaths != null)
			{
				int index = 0;
				foreach (FilePathArray filePaths in allPaths)
				{
					fileAssocss[index] = new ArrayList();

					// A null FilePaths leaves an empty list in that slot.
					if (filePaths.FilePaths != null)
					{
						foreach (Connectivity.Proxies.Document.DocumentServiceProxy.FilePath each in filePaths.FilePaths)
						{
							// Unlike the None branch, each path wraps a new FileVersion built from
							// the server's file, which can be an associated file rather than the
							// input.
							fileAssocss[index].Add (new Services.Document.FileVersion.Path (
								Services.Document.FileVersion.Create (each.File, FileServices),
								each.Path));
						}
					}

					++index;
				}
			}

			return fileAssocss;
		}

		/// <param name="fileVersions">Any FileVer array.  The index corresponds to the element return not a file id.</param>
		/// <param name="relations">Select filepath relations: none, parent, child, or both.</param>
		/// <param name="recurse">boolean: Recurse associations</param>
		/// <param name="getLatest">boolean: Instead of passed version, use latest version</param>
		/// <param name="fileAttribs">Select file attributes, select normal file which are not hidden.</param>
		public ArrayList[] GetDependencyAssociations (
			Services.Document.FileVersion[] fileVersions,
			FileVersion.DependencyRelationEnum relations,
			bool recurse,
			bool getLatest,
			File.Attributes fileAttribs)
		{
			// Unlike GetPathAssociations, None returns a zero-length array rather than folder
			// paths.
			if (fileVersions.Length <= 0 || relations == FileVersion.DependencyRelationEnum.None)
				{ return new ArrayList[0]; }

			AssociationRelationEnum relation;
			relation = (AssociationRelationEnum)relations;

			bool useNormalAtts = (fileAttribs == File.Attributes.Hidden ? true : false);

			FileAssocArray[] allAssocs = null;
			long[] ids = new long[fileVersions.Length];

			// The ids and the matching query are chosen together, as in GetPathAssociations.
			if (getLatest)
			{
				int i = 0;
				foreach (Connectivity.Services.Document.FileVersion each in fileVersions)
					{ ids[i++] = each.File.MasterId; }

				allAssocs = DocumentServiceMethods.GetLatestFileAssociationsByMasterIds (this.SecurityContext, ids, relation, recurse, useNormalAtts);
			}
			else
			{
				int i = 0;
				foreach (Connectivity.Services.Document.FileVersion each in fileVersions)
					{ ids[i++] = each.Id; } 

				allAssocs = DocumentServiceMethods.GetFileAssociationsByIds (this.SecurityContext, ids, relation, recurse, useNormalAtts);
			}

			// Slots stay null when allAssocs is null or shorter than the input.
			ArrayList[] fileAssocss = new ArrayList[fileVersions.Length];

			if (allAssocs != null)
			{
				int index = 0;
				foreach (FileAssocArray fileAssocs in allAssocs)
				{
					fileAssocss[index] = new ArrayList();

					if (fileAssocs.FileAssocs != null)
					{
						foreach (FileAssoc each in fileAssocs.FileAssocs)
						{
							// Each Dependency holds new parent and child versions. The attachment
							// flag is true only for AssociationType.Attachment; every other type
							// counts as a dependency.
							fileAssocss[index].Add (new Services.Document.FileVersion.Dependency (
								Services.Document.FileVersion.Create (each.ParFile, FileServices),
								Services.Document.FileVersion.Create (each.CldFile, FileServices),
								each.Typ == AssociationType.Attachment ? true : false, 
								each.Source));
						}
					}

					++index;
				}
			}

			return fileAssocss;
		}

		public ArrayList GetFileVersionsByIDs(long[] fileVersionIds)
		{
			this.BeginCall(this, EventArgs.Empty);

			// Results keep the server's order; a null reply gives an empty list.
			Connectivity.Proxies.Document.DocumentServiceProxy.File[]	dataFileVersionsArray = DocumentServiceMethods.GetFilesByIds(
				this.SecurityContext,
				fileVersionIds);
			ArrayList	alDataFileVersions = new ArrayList();
			
			if (dataFileVersionsArray != null)
			{
				for(int i = 0; i < dataFileVersionsArray.Length; ++i)
				{
					alDataFileVersions.Add(Services.Document.FileVersion.Create(dataFileVersionsArray[i], this.FileServices));
				}
			}
			
			return alDataFileVersions;
		}

		public ArrayList GetChildDependencyRestrictions(Services.Document.FileVersion current, Services.Document.FileVersion.Dependency[] dependencies)
		{
			this.BeginCall(this, EventArgs.Empty);

			long[]	dependentFileVerIds;
			string[]	IDependentFileVerSources;
			long[]	attachFileVerIds;
			string[]	attachSources;
			
			// Splits the dependencies into dependent and attachment id and source arrays; only the
			// two id arrays are passed to the server below.
			Services.Document.FileVersion.Dependency.ConvertToIdArrays(dependencies, out dependentFileVerIds, out IDependentFileVerSources, out attachFileVerIds, out attachSources);
			
			// Restrictions are computed for current.Id against the proposed dependent and
			// attachment ids.
			FileAssocRestric[]	dataFileAssocRestricArray = DocumentServiceMethods.GetFileAssociationRestrictionsById(
				this.SecurityContext,
				current.Id,
				dependentFileVerIds,
				attachFileVerIds);
			ArrayList	alDataFileAssocRestrictions = new ArrayList();
			
			if (dataFileAssocRestricArray != null)
			{
				for(int i = 0; i < dataFileAssocRestricArray.Length; ++i)
				{
					alDataFileAssocRestrictions.Add(new Services.Document.FileVersion.DependencyRestriction(dataFileAssocRestricArray[i]));
				}
			}
			
			return alDataFileAssocRestrictions;
		}

		public ArrayList GetBOMDataByIds(long[] fileVersionIds)
		{
			this.BeginCall(this, EventArgs.Empty);

			// Each returned BOM becomes one BOMData bound to FileServices.
			BOM[]	dataBOMArray = DocumentServiceMethods.GetBOMByFileIds(
				this.SecurityContext,
				fileVersionIds);
			ArrayList	alBOMData = new ArrayList();
			
			if (dataBOMArray != null)
			{
				for(int i = 0; i < dataBOMArray.Length; ++i)
				{
					alBOMData.Add(new BOMData(dataBOMArray[i], this.FileServices));
				}
			}
			
			return alBOMData;
		}

		public BOMData GetBOMDataById (long fileVersionId)
		{
			this.BeginCall(this, EventArgs.Empty);

			// The server reply goes into BOMData as is, with no null check here.
			BOMData obj = new BOMData(
				DocumentServiceMethods.GetBOMByFileId (this.SecurityContext, fileVersionId),
				this.FileServices);
			
			return obj; 
		}

		/// <summary>
		///  Get all latest version file paths that are duplicates
		/// </summary>
		public ArrayList GetLatestDuplicateVersionPaths ()
		{
			this.BeginCall(this, EventArgs.Empty);

			// The server call receives only the security context, with no name or folder filter.
			Connectivity.Proxies.Document.DocumentServiceProxy.FilePath[] filePathArray = DocumentServiceMethods.GetLatestDuplicateFilePaths(
				this.SecurityContext);

			ArrayList	filePaths = new ArrayList();
			
			if (filePathArray != null)
			{
				for(int i = 0; i < filePathArray.Length; ++i)
				{
					filePaths.Add(new Services.Document.FileVersion.Path(
						Services.Document.FileVersion.Create(filePathArray[i].File, this.FileServices),
						filePathArray[i].Path));
				}
			}
			
			return filePaths;
		}

		/// <param name="fileNames">array of file names</param>
		public ArrayList GetLatestVersionPathsByNames (string[] fileNames)
		{
			this.BeginCall(this, EventArgs.Empty);

			// The server returns one FilePathArray per requested name.
			Connectivity.Proxies.Document.DocumentServiceProxy.FilePathArray[] filePathArray = DocumentServiceMethods.GetLatestFilePathsByNames(
				this.SecurityContext,
				fileNames);

			ArrayList	filePaths = new ArrayList();
			
			if (filePathArray != null)
			{
				foreach (Connectivity.Proxies.Document.DocumentServiceProxy.FilePathArray each in filePathArray)
				{
					// An inner list is added for every server entry, even a null or empty one.
					// This keeps the outer list's positions matched to the server array.
					ArrayList pathList = new ArrayList ();
					filePaths.Add (pathList);
					if (each != null && each.FilePaths != null)
					{
						foreach (Connectivity.Proxies.Document.DocumentServiceProxy.FilePath currentEach in each.FilePaths)
						{
							pathList.Add (new Services.Document.FileVersion.Path (
								Services.Document.FileVersion.Create (currentEach.File, this.FileServices),
								currentEach.Path));
						}
					}
				}
			}
			
			return filePaths;
		}

	} // public sealed class FileVersions
}
