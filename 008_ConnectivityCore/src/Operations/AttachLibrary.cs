using System;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Operations;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public class AttachLibrary: Attach
	{
		string m_newPartitionId;
		/// Class constructor
		/// Knowledge Library Name
		/// Knowledge Library Database File path
		/// Knowledge Library Log File path
		public AttachLibrary(string name, string datafile, string logfile):this(name, datafile, logfile, null){}

		/// Class constructor
		/// Knowledge Library Name
		/// Knowledge Library Database File path
		/// Knowledge Library Log File path
		/// Optional Library Partition Id to be created when the library is attached
		public AttachLibrary(string name, string datafile, string logfile, string newPartitionId):base(name, datafile, logfile)
		{
			m_newPartitionId = newPartitionId;
		}

		/// Database Type
		public override KnowledgeDatabaseType DatabaseType { get {return KnowledgeDatabaseType.Library;} }

		/// Attach Library to Master operation
		/// KnowledgeDatabase
		protected override KnowledgeDatabase AttachToMaster()
		{
			string partitionId, partitionDispName;
			Guid guid;

			GetLibraryGuidAndPartition(out guid, out partitionId, out partitionDispName);

			if(partitionId == null)
				partitionId = String.Empty;
		    
			//Use Given Partition ID
			partitionId = (m_newPartitionId == null) ? partitionId : m_newPartitionId;

			if ( KnowledgeLibraries.GetKnowledgeLibrary(guid, partitionId) != null )
				throw new CoreException(CoreErrCodes.DuplicateLibraryGuid, new string[] { DatabaseName});

			KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryByName(DatabaseName);

			if(library == null)
			{
				KnowledgeLibraries.AddToKnowledgeMaster(SystemIdentity.CurrentIdentity.User.Id, DatabaseName, Guid.Empty, partitionId);
				library = KnowledgeLibraries.GetKnowledgeLibraryByName(DatabaseName);
			}

			KnowledgeLibraries.UpdateKnowledgeLibrary(library.Id, guid, partitionId);

			return KnowledgeLibraries.GetKnowledgeLibraryByName(DatabaseName);
		}

		/// Gets a Library GUID and a Library Partition from the specified
		/// Knowledge Library Database
		private void GetLibraryGuidAndPartition(out Guid guid, out string partitionId, out string partitionDispName)
		{
			using(AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.RequiresNone, DatabaseName))
			{
				guid = Guid.Empty;
				partitionId = "";
				partitionDispName = "";

				string id = LegacyVersions.GetOptionValue("_LibraryId");
				if ( id != null )
					guid = new Guid(id);

				partitionId = LegacyVersions.GetOptionValue("_LibraryPartitionId");
				partitionDispName = LegacyVersions.GetOptionValue("_LibraryPartitionDispName");
			}
		}
	}
}
