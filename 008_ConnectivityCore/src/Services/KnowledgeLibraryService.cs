using System;
using System.Web.Services;
using System.Security.Principal;
using System.IO;
using System.Collections;
using System.Data.SqlClient;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Security;
using Connectivity.Core.Operations;
using Connectivity.Core.Util;

using Connectivity.Proxies.Utils;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Service to manage the KnowledgeLibraries and their partitions.
	/// </summary>
	[Service]
	public class KnowledgeLibraryService:ContextBoundObject
	{
		public KnowledgeLibraryService()
		{
		}

		#region KnowledgeLibrary
		/// <summary>
		/// Api method to add a new KnowledgeLibrary.
		/// </summary>
		/// <param name="libraryName"></param>
		/// <returns></returns>
		[ServiceAPI(
			 TransactionReqs.RequiresNew, 
			 DatabaseReqs.RequiresSystem, 
			 Permission.SystemPermission.LibraryCreate)]
		public KnowledgeLibrary AddKnowledgeLibrary(string libraryName, Guid libguid, string partitionId)
		{
			if ((libraryName == null) || (libraryName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			LibraryPartition libPart = null;
			if ((partitionId == null) || (partitionId.Length == 0))
			{
				libPart = new LibraryPartition("", "");
			}
			else
			{
				libPart = KnowledgeLibraries.GetLibraryPartition(partitionId);
			}

			CreateLibrary op = new CreateLibrary(libraryName, libguid, libPart);
			KnowledgeLibrary result = op.Execute();

			MetadataState.Instance.OnAdministratorOperation();

			return result;
		}
		
		/// <summary>
		/// Api method to delete an KnowledgeLibrary.
		/// </summary>
		/// <param name="libraryId"></param>
		/// <returns></returns>
		[ServiceAPI(
			 TransactionReqs.RequiresNone, 
			 DatabaseReqs.RequiresSystem, 
			 Permission.SystemPermission.LibraryDelete)]
		public void DeleteKnowledgeLibrary(long libraryId)
		{
			KnowledgeLibrary library  = KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
			if (library == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			DeleteLibrary op = new DeleteLibrary(library);
			op.Execute();

			MetadataState.Instance.OnAdministratorOperation();
		}
		
		/// <summary>
		/// Api method to delete an KnowledgeLibrary.
		/// </summary>
		/// <param name="libraryName"></param>
		/// <returns></returns>
		[ServiceAPI(
			 TransactionReqs.RequiresNone, 
			 DatabaseReqs.RequiresSystem, 
			 Permission.SystemPermission.LibraryDelete)]
		public void DeleteKnowledgeLibrary(string libraryName)
		{
			if ((libraryName == null) || (libraryName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibrary library  = KnowledgeLibraries.GetKnowledgeLibraryByName(libraryName);
			if (library == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			DeleteLibrary op = new DeleteLibrary(library);
			op.Execute();

			MetadataState.Instance.OnAdministratorOperation();
		}

		/// <summary>
		/// Api method to retrieve all KnowledgeLibraries.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public ArrayList GetAllKnowledgeLibraries()
		{
			return KnowledgeLibraries.GetAllKnowledgeLibraries();
		}		
		
		/// <summary>
		/// Returns KnowledgeLibrary by ID.
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public KnowledgeLibrary GetKnowledgeLibraryById(long id)
		{
			KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryById(id);
			if (library == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}
			
			return library;
		}		
		
		/// <summary>
		/// Returns KnowledgeLibrary by name.
		/// </summary>
		/// <param name="libraryname"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public KnowledgeLibrary GetKnowledgeLibraryByName(string libraryname)
		{
			if ((libraryname == null) || (libraryname.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibrary library =
				KnowledgeLibraries.GetKnowledgeLibraryByName(libraryname);
			if (library == null)
			{
				throw new CoreException
					(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			return library;
		}		
		
		/// <summary>
		/// Returns the list of KnowledgeLibraries given the list of their ids.
		/// </summary>
		/// <param name="ids"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public ArrayList FindKnowledgeLibrariesByIds(long[] ids)
		{	
			if ((ids == null) || (ids.Length == 0))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList library = new ArrayList();

            foreach(long id in ids)
			{
				KnowledgeLibrary KL = KnowledgeLibraries.GetKnowledgeLibraryById(id);
				if (KL != null)
				{
					library.Add(KL);
				}
				else
				{
					library.Add(new KnowledgeLibrary(-1, String.Empty, Guid.Empty, "", DateTime.Now, -1));
				}
			}

			return library;
		}		
		
		/// <summary>
		/// Returns the list of KnowledgeLibraries given the list of their names.
		/// </summary>
		/// <param name="names"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public ArrayList FindKnowledgeLibrariesByNames(string[] names)
		{	
			if ((names == null) || (names.Length == 0))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList library = new ArrayList();

			foreach(string name in names)
			{
				KnowledgeLibrary KL = KnowledgeLibraries.GetKnowledgeLibraryByName(name);
				if (KL != null)
				{
					library.Add(KL);
				}
				else
				{
					library.Add(new KnowledgeLibrary(-1, String.Empty, Guid.Empty, "", DateTime.Now, -1));
				}
			}

			return library;
		}		

		/// <summary>
		/// Returns the list of KnowledgeLibraries given the list of their library IDs and the partition ID.
		/// </summary>
		/// <param name="libraryguids"></param>
		/// <param name="partitionId"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public ArrayList FindKnowledgeLibraries(Guid[] libraryguids, string partitionId)
		{	
			if ((libraryguids == null) || (libraryguids.Length == 0) || (partitionId == null) || (partitionId.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList library = new ArrayList();

			foreach(Guid g in libraryguids)
			{
				KnowledgeLibrary KL = KnowledgeLibraries.GetKnowledgeLibrary(g, partitionId);
				if (KL != null)
				{
					library.Add(KL);
				}
				else
				{
					library.Add(new KnowledgeLibrary(-1, String.Empty, Guid.Empty, "", DateTime.Now, -1));
				}
			}
			
			return library;
		}

		/// <summary>
		/// retrieve KnowledgeLibraries by the partition ID.
		/// </summary>
		/// <param name="partitionId"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			PrincipalReqs.AllowsAnonymous,
			Permission.SystemPermission.AllowAny)]
		public ArrayList FindKnowledgeLibrariesByPartitionId(string partitionId)
		{	
			if ((partitionId == null) || (partitionId.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			return KnowledgeLibraries.GetKnowledgeLibrariesByPartitionId(partitionId);
		}

		/// <summary>
		/// Returns the size of the database in KBytes.
		/// </summary>
		/// <param name="libraryName"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresNone, 
			Permission.SystemPermission.AllowAny)]
		public long GetLibraryDatabaseSize(string libraryName)
		{
			return KnowledgeMasters.GetDatabaseSize(libraryName);
		}

		/// <summary>
		/// Sum of the size of the database in KBytes, for each library.
		/// Libraries whose database does not exist are skipped.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem, 
			Permission.SystemPermission.AllowAny)]
		public long GetAggregateDatabaseSize()
		{
			long res = 0;
			ArrayList libs = KnowledgeLibraries.GetAllKnowledgeLibraries();
            foreach(KnowledgeLibrary lib in libs)
			{
				if (KnowledgeMasters.DoesDbExist(lib.DatabaseName))
				{
					res += KnowledgeMasters.GetDatabaseSize(lib.DatabaseName);
				}
			}

			return res;
		}



		/// <summary>
		/// Migrate a KL to the current vault version. 
		/// If the KL is already up to date, no administrator operation is signalled.
		/// </summary>
		/// <param name="libraryName"></param>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.RequiresSecureAndDatabaseAdmin,
			Permission.SystemPermission.LibraryMigrate)]
		public void MigrateKnowledgeLibrary(string libraryName, OnProgressDelegate onProgress)
		{
			if ((libraryName == null) || (libraryName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			SystemPrincipal sp = SystemPrincipal.Assign(SystemPrincipal.CurrentPrincipal.Token, libraryName);
			try
			{
				KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryByName(libraryName);
				if (library == null)
				{
					throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist, new string[]{libraryName});
				}

				DatabaseLocking.DatabaseLock dl = DatabaseLocking.LockDatabaseGlobal(libraryName);
				try
				{
					MigrateLibrary op = new MigrateLibrary(library);
					ProgressState progState = new ProgressState(onProgress);
					op.SetProgressListener(progState);
					progState.Notify();
					op.Execute();

					if (op.MigrationsCount > 0)
					{
						MetadataState.Instance.OnAdministratorOperation();
					}
				}
				finally
				{
					if (dl != null)
					{
						((IDisposable)dl).Dispose();
					}
				}

				ArrayList partitions;
				string curPartition;
				using (Transaction tx = new Transaction (TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary)) 
				{
					partitions = KnowledgeLibraries.GetAllLibraryPartitions();
					curPartition  = LegacyVersions.GetOptionValue("_LibraryPartitionId");
				}

				// register the partitions of the library and their update associations
				foreach (LibraryPartition lp in partitions)
				{
					KnowledgeLibraries.AddLibraryPartition(lp.Id, lp.DispName);
				}

				foreach (LibraryPartition lp in partitions)
				{
					foreach (string toPartition in lp.UpdateAssociations)
					{
						KnowledgeLibraries.AddLibraryPartitionUpdate(lp.Id, toPartition);
					}
				}

				// partition in the library database changed, record it for the library
				if (library.PartitionId != curPartition)
				{
					KnowledgeLibraries.UpdateKnowledgeLibrary(library.Id, library.LibraryGuid, curPartition);
				}
			}
			finally
			{
				if (sp != null) 
					((IDisposable)sp).Dispose();
			}
		}
		/// <summary>
		/// Attach an KL to vault and register it.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		[ServiceAPI(
			 TransactionReqs.RequiresNew, 
			 DatabaseReqs.RequiresSystem,
			 PrincipalReqs.RequiresSecure | PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin, 
			 Permission.SystemPermission.LibraryAttach)]
		public KnowledgeLibrary AttachKnowledgeLibrary(string name, string datafile, string logfile)
		{
			if ((name == null) || (name.Trim() == String.Empty) || 
				(datafile == null) || (datafile.Trim() == String.Empty) || 
				(logfile == null) || (logfile.Trim() == String.Empty) )
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			AttachLibrary op = new AttachLibrary(name, datafile, logfile);
			KnowledgeLibrary KL = (KnowledgeLibrary)op.Execute();

			MetadataState.Instance.OnAdministratorOperation();

			return KL;
		}

		/// <summary>
		/// Detach a KL from the vault and from the list of registered KLs.
		/// </summary>
		/// <param name="libraryId"></param>
		[ServiceAPI(
			 TransactionReqs.RequiresNone, 
			 DatabaseReqs.RequiresSystem, 
			 PrincipalReqs.RequiresSecureAndDatabaseAdmin, 
			 Permission.SystemPermission.LibraryDetach)]
		public void DetachKnowledgeLibrary(long libraryId)
		{
			KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
			if (library == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			KnowledgeLibraries.RemoveFromKnowledgeMaster(library);
			KnowledgeMasters.DetachDatabase(library.DatabaseName);

			MetadataState.Instance.OnAdministratorOperation();
		}

		
		/// <summary>
		/// Gets the site-kl compatibility.
		/// </summary>
		/// <param name="libName"></param>
		/// <returns></returns>
		[ServiceAPI(
			 TransactionReqs.RequiresNone, 
			 DatabaseReqs.RequiresNone, 
			 PrincipalReqs.AllowsAnonymous )]
		public CompatibilityData GetSiteCompatibilityWithKnowledgeLibrary(string libName)
		{
			if ( (libName == null) || (libName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			return SiteCompatibility.GetSiteCompatibilityWithKnowledgeLibrary(libName);
		}

		/// <summary>
		/// For myself, checks that the underlying database do exist.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.AllowsAnonymous)]
		public ArrayList ValidateKnowledgeLibraryService()
		{
			ArrayList errs = new ArrayList();
	
			ArrayList libs = KnowledgeLibraries.GetAllKnowledgeLibraries();
			if (libs != null && libs.Count > 0)
			{
                foreach(object l in libs)
				{
					KnowledgeLibrary lib = (KnowledgeLibrary)l;
					if (!KnowledgeMasters.DoesDbExist(lib.DatabaseName))
					{
						errs.Add(new VaultError(3L, lib.Id, lib.DatabaseName));
					}
				}
			}

			return errs;
		}


		[ServiceAPI(
			TransactionReqs.Requires, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.AllowsAnonymous)]
		public void AddLibraryPartition(string partitionId, string partitionDisplayName)
		{
			if ((partitionId == null) || (partitionId.Trim() == String.Empty) || 
				(partitionDisplayName == null) || (partitionDisplayName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibraries.AddLibraryPartition(partitionId, partitionDisplayName);
		}
		
		[ServiceAPI(
			TransactionReqs.Requires, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.AllowsAnonymous)]
		public void AddLibraryPartitionUpdateAssociation(
			string fromPartitionId, string toPartitionId)
		{
			if ((fromPartitionId == null) || (fromPartitionId.Trim() == String.Empty) || 
				(toPartitionId == null) || (toPartitionId.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibraries.AddLibraryPartitionUpdate(fromPartitionId, toPartitionId);
		}

		/// <summary>
		/// Gets all KL partitions.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.AllowsAnonymous)]
		public ArrayList GetAllLibraryPartitions()
		{
			return KnowledgeLibraries.GetAllLibraryPartitions();
		}

		/// <summary>
		/// Changes KL Partition.
		/// </summary>
		/// <param name="libraryId"></param>
		/// <param name="newPartitionId"></param>
		/// <returns></returns>
		[ServiceAPI(
			TransactionReqs.Requires, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.AllowsAnonymous)]
		public KnowledgeLibrary SetLibraryPartition(long libraryId, string newPartitionId)
		{
			if ((newPartitionId == null) || (newPartitionId.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
			if (library == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			KnowledgeLibraries.UpdateKnowledgeLibrary(libraryId, library.LibraryGuid, newPartitionId);

			ArrayList partitions = KnowledgeLibraries.GetLibraryPartitionFamily(newPartitionId);
			if (partitions == null || partitions.Count == 0)
			{
				throw new CoreException(CoreErrCodes.LibraryPartitionDoesNotExist);
			}

			using(Connectivity.Core.Database.Transaction tx = 
					  new Connectivity.Core.Database.Transaction 
					  (TransactionReqs.RequiresNew, (KnowledgeDatabase)library))
			{
				foreach (LibraryPartition lp in partitions)
				{
					KnowledgeLibraries.AddLibraryPartition(lp.Id, lp.DispName);
				}

				LibraryPartition curPartition = (LibraryPartition)partitions[0];

				foreach (string part in curPartition.UpdateAssociations)
				{
					KnowledgeLibraries.AddLibraryPartitionUpdate(curPartition.Id, part);
				}

				// forcing switch at db
				KnowledgeMasters.SetKnowledgeOption("_LibraryPartitionId", curPartition.Id);
				KnowledgeMasters.SetKnowledgeOption("_LibraryPartitionDispName ", curPartition.DispName);

				tx.SetComplete();
			}

			return KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
		}

		/// <summary>
		/// Copy a KL's DB.
		/// </summary>
		[ServiceAPI(
			TransactionReqs.RequiresNone, 
			DatabaseReqs.RequiresSystem,
			PrincipalReqs.RequiresSecureAndDatabaseAdmin,
			Permission.SystemPermission.LibraryCreate)]
		public void CopyLibrary(long libraryId, string newPartitionId, string newDatabaseName)
		{
			//
			// lookup source library
			//

			if ((newPartitionId == null) || (newPartitionId.Trim() == String.Empty) || 
				(newDatabaseName == null) || (newDatabaseName.Trim() == String.Empty))
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeLibrary srcLibrary
				= KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
			if (srcLibrary == null)
			{
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);
			}

			//
			// lookup source library partition and check there is another partition that 
			// can update it (new partition for the new library) 
			//
			LibraryPartition srcPartition 
				= KnowledgeLibraries.GetLibraryPartition(srcLibrary.PartitionId);
			if (srcPartition == null)
			{
				throw new CoreException(CoreErrCodes.LibraryPartitionDoesNotExist);
			}
			if (! srcPartition.UpdateAssociations.Contains(newPartitionId))
			{
				throw new CoreException(CoreErrCodes.LibraryPartitionUpdateDoesNotExist);
			}

			//
			// lookup the location of the source library db and log 
			// and detach source library
			// 
			string srcDb, srcLog;
			KnowledgeMasters.GetDBFiles(srcLibrary.DatabaseName, out srcDb, out srcLog);
			DetachKnowledgeLibrary(srcLibrary.Id);

			//
			// generate new kl db and log names
			//
            string newDb      = Path.Combine(Path.GetDirectoryName(srcDb), newDatabaseName+".mdf");
            string newLog      = Path.Combine(Path.GetDirectoryName(srcLog), newDatabaseName+"_log.ldf");
			if (KnowledgeMasters.PathExistsAtDBServer(newDb) || 
				KnowledgeMasters.PathExistsAtDBServer(newLog))
			{
				// restore the previous source library
				new AttachLibrary(srcLibrary.DatabaseName, srcDb, srcLog).Execute();
				throw new CoreException(CoreErrCodes.DbFileAlreadyExists);
			}

			KnowledgeMasters.CopyFileAtDBServer(srcDb, newDb);
			KnowledgeMasters.CopyFileAtDBServer(srcLog, newLog);


			// restore the previous source library
			AttachLibrary aop = new AttachLibrary(srcLibrary.DatabaseName, srcDb, srcLog);
			aop.Execute();

			// add the new library and delete the new DB if there are issues
			try
			{
				aop = new AttachLibrary(newDatabaseName, newDb, newLog, newPartitionId);
				aop.Execute();
			}
			catch
			{
				// delete the DB
				KnowledgeMasters.DeleteFileAtDBServer(newDb);
				KnowledgeMasters.DeleteFileAtDBServer(newLog);
				throw;
			}

			// retrieve the new library info and change its partition
			srcLibrary = KnowledgeLibraries.GetKnowledgeLibraryByName(newDatabaseName);

			SetLibraryPartition(srcLibrary.Id, newPartitionId); 
		}
		#endregion








	}
}
