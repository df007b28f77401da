using Connectivity.Proxies.Document.DocumentServiceProxy;

namespace Connectivity.Services.Document
{
	public class Purge
	{
		public Purge()
		{
		}

		public class Restriction
		{
			private FileDelRestricEx m_serverState;

			public Restriction()
			{
			}

			/// <param name="serverState">The wrapped state attribute</param>
			protected virtual void Initialize(ServerState serverState)
			{
				m_serverState = serverState.FilePurgeRestric;
			}

			/// <summary>
			/// For an "isCheckedOut" restriction this member gives the user's login name
			/// For a "hasLock" restriction this member gives the lock folder global filesystem name
			/// For a "hasLock" restriction _param2 gives the lock folder display path name
			/// </summary>
			public string Param
			{
				get { return m_serverState.Param; }
			}

			/// <summary>
			/// Gives a secondary display name for the restriction (e.g., the restricting file and/or another file in the chain)
			/// </summary>
			public string Param2
			{
				get { return m_serverState.Param2; }
			}

			/// <summary>
			/// The generic factory lets derived restriction types take part in Initialize, since
			/// their constructors take no arguments.
			/// </summary>
			internal static PURGERESTRICTION Create<PURGERESTRICTION>(FileDelRestricEx serverState) where PURGERESTRICTION : Services.Document.Purge.Restriction, new()
			{
				PURGERESTRICTION obj =  new PURGERESTRICTION();
				// ServerState exposes the wrapped value as FilePurgeRestric; Initialize is virtual
				// so subclasses can read more from it.
				obj.Initialize(new ServerState(serverState));
				return obj;
			}

			///<summary>
			/// The master ID of the file with which the restriction is associated
			///</summary>
			public long FileMasterId
			{
				get { return m_serverState.MasterId; }
			}

			///<summary>
			/// The version ID file with which the restriction is associated
			///</summary>
			public long FileVersionId
			{
				get { return m_serverState.FileId; }
			}

			///<summary>
			/// The version number of the file with which the restriction is associated
			///</summary>
			public int FileVersionNumber
			{
				get { return m_serverState.VerNum; }
			}

			/// <summary>
			/// A code describing the reason for the restriction, as follows:
			///   hasDependPaths=1
			///   isCheckedOut=2
			///   rootFolder=3
			///   hasLinks=4
			///   hasAttaches=5
			///   hasLabelPaths=6
			///   hasLockPaths=7
			///   hasChanges=8
			///   hasPostings=9
			/// </summary>
			public int Code
			{
				get { return m_serverState.Code; }
			}
		} // public class Restriction

		public class Status
		{
			private File m_file;

			private Files m_fileServices;

			private FileDelStatus m_serverState;

			internal Status(FileDelStatus serverState, Files fileServices)
			{
				m_serverState = serverState;
				m_fileServices = fileServices;
			}

			/// <summary>
			/// Based on serverState.File
			/// </summary>
			public File File
			{
				get 
				{ 
					// Created lazily on first access and cached for later reads.
					if (m_file == null)
					{
						m_file = Connectivity.Services.Document.File.Create(m_serverState.File, m_fileServices); 
					}
					return m_file; 
				}
			}

			/// <summary>
			/// Whether the purge succeeded (status code purgedOk=1).
			/// </summary>
			public bool SuccessfullyPurged
			{
				// 1 means purgedOk; every other code counts as not purged.
				get { return m_serverState.Code == 1; }
			}
		} // public class Status
	} // public class Purge
}
