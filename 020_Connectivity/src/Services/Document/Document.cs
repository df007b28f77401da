/*
 * Wraps one file version's server state and hands server work to the FileVersions service reached
 * through the shared Files object. Instances come from the FileVersion.IFactory registered on
 * Files, so Create and Clone both go through that factory rather than calling the constructor
 * directly. Every property reads through the wrapped File object, which RefreshState or the File
 * setter can swap out. BOM data is fetched lazily and cached per instance. The dependency and path
 * queries all send a one-element array to the service and unwrap the first list. The nested types
 * model links, restrictions and virtual paths between versions.
 */
namespace Connectivity.Services.Document
{
	using System;
	using System.Collections;

	public class NamingSchemeOptions
	{
		public bool UseScheme;
		public bool PrefixChecked;
		public bool SuffixChecked;
		public bool IncrementChecked;
		public long SelectedSchemeId = -1;
	}

	/// <summary>
	/// Two FileVersion objects are equal when they are the same runtime type with the same
	/// VersionId, and they sort by VersionNumber.
	/// </summary>
	public class FileVersion : IComparable
	{
        /// <summary>
        /// Filled on the first read of BOMData and then reused; GetCacheBOMData returns it without
        /// a server call, so it may be null.
        /// </summary>
        private BOMData m_bomData;
        private Files m_fileServices;
        /// <summary>
        /// Source of every read-only property below; replacing it changes all of them at once.
        /// </summary>
        private File m_fileServerState;

        /// <summary>
        /// Builds a fresh File wrapper from serverState.File, so each FileVersion starts with its
        /// own File object bound to the same Files services.
        /// </summary>
        protected internal FileVersion(ServerState serverState, Files fileServices)
        {
            m_fileServices = fileServices;
            m_fileServerState = Connectivity.Services.Document.File.Create(serverState.File, m_fileServices);        
        }

        /// <summary>
        /// Wraps the proxy record in ServerState and lets the registered factory decide the
        /// concrete type returned.
        /// </summary>
        internal static FileVersion Create(Connectivity.Proxies.Document.DocumentServiceProxy.File serverState, Files fileServices)
        {
            FileVersion.IFactory factory = fileServices.FileVersionFactory;
            return factory.Create(new ServerState(serverState), fileServices);
        }

        // Versions sort by their number, oldest first (File.GetVersions).
        public int CompareTo(object obj)
        {
            // The cast is unchecked, so a null or non-FileVersion argument throws instead of
            // returning a sign.
            return VersionNumber.CompareTo(((FileVersion)obj).VersionNumber);
        }

        // creates a new FileVersion from itself
        public FileVersion Clone()
        {
            // The copy is rebuilt from the current File's ServerState through the factory, so it
            // starts with an empty BOM cache.
            FileVersion.IFactory factory = m_fileServices.FileVersionFactory;
            return factory.Create(this.m_fileServerState.ServerState, m_fileServices);
        }

        internal File FileServerState
        {
            get { return m_fileServerState; }
            set { m_fileServerState = value; }
        }

        public override bool Equals(object obj)
        {
            // The exact type check means a subclass instance never equals a base instance, even
            // with the same VersionId.
            if (obj == null || obj.GetType() != this.GetType())
                return false;

            // Compares the full VersionId.
            return (((FileVersion)obj).VersionId == this.VersionId);
        }

        public override int GetHashCode()
        {
            // Hashes the full 64-bit VersionId without overflow.
            return this.VersionId.GetHashCode();
        }

        public override string ToString()
        {
            return this.Name;
        }


        private FileVersions FileVersionServices
        {
            get { return m_fileServices.FileVersionServices; }
        }

        public string Name
        {
            get { return m_fileServerState.Name; }
        }

        public File File
        {
            get { return m_fileServerState; }
            // Goes through FileServerState just as RefreshState does; the BOM cache is left as it
            // was.
            set { FileServerState = value; }
        }

        public int VersionNumber
        {
            get { return m_fileServerState.VersionNumber; }
        }

        public long Checksum
        {
            get { return m_fileServerState.Checksum; }
        }

        public DateTime CreateDate
        {
            get { return m_fileServerState.CreateDate; }
        }

        public long CreateUserId
        {
            get { return m_fileServerState.CreateUserId; }
        }

        public string CreateUserName
        {
            get { return m_fileServerState.CreateUserName; }
        }

        public string Comment
        {
            get { return m_fileServerState.Comment; }
        }

        /// <summary>
        /// Same value as VersionId; Dependency code uses Child.Id, so dependency ids are version
        /// ids.
        /// </summary>
        public long Id
        {
            get { return VersionId; }
        }

        public long VersionId
        {
            get { return m_fileServerState.VersionId; }
        }

        public long MasterId
        {
            get { return m_fileServerState.MasterId; }
        }

        public Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification FileClass
        {
            get { return m_fileServerState.FileClass; }
            set { m_fileServerState.FileClass = value; }
        }

        public long FileSize
        {
            get { return m_fileServerState.FileSize; }
        }

        public bool OnSite
        {
            get { return m_fileServerState.OnSite; }
            internal set { m_fileServerState.OnSite = value; }
        }

        /// <summary>
        /// Gives whatever BOMData last cached or was assigned, possibly null.
        /// </summary>
        public BOMData GetCacheBOMData()
        {
            return m_bomData;
        }

        /// <summary>
        /// Queries the server on every call and does not update the cache.
        /// </summary>
        public BOMData GetBOMData()
        {
            return FileVersionServices.GetBOMDataById(VersionId);
        }

        public BOMData BOMData
        {
            get
            {
                // On the first read it fetches from the server, takes the ServerState and wraps a
                // new BOMData bound to m_fileServices; assigning null through the setter forces
                // another fetch on the next read.
                if (m_bomData == null)
                {
                    Connectivity.Proxies.Document.DocumentServiceProxy.BOM bomState = GetBOMData().ServerState;
                    m_bomData = new BOMData(bomState, m_fileServices);
                }
                return m_bomData;
            }
            set { m_bomData = value; }
        }

        public void RefreshState(FileVersion refreshedFileVer)
        {
            // Adopts the other version's File object itself rather than copying its values, so
            // both instances then share it.
            FileServerState = refreshedFileVer.FileServerState;
        }

        public void DownloadFileVersion(string downloadToPath, Connectivity.Proxies.Document.DocumentServiceMethods.IMultiSiteSyncProvider askToAllowSynch)
        {
            FileVersionServices.DownloadFileVersion(this, downloadToPath, askToAllowSynch);
        }

        public void DownloadFileVersion(string downloadToPath, string fileName, Connectivity.Proxies.Document.DocumentServiceMethods.IMultiSiteSyncProvider askToAllowSynch)
        {
            FileVersionServices.DownloadFileVersion(this, downloadToPath, fileName, askToAllowSynch);
        }

        /// <summary>
        /// Keys are version numbers, so the latest entry is looked up by its key. For keys {1, 3,
        /// 2} it returns fileVersions[3], and for an empty list it returns null.
        /// </summary>
        public static FileVersion GetLatestVersionFromList(SortedList fileVersions)
        {
            FileVersion latestVersion = null;
            int latestNumber = GetLatestVersionNumberFromList(fileVersions);

            if (latestNumber != -1)
                latestVersion = fileVersions[latestNumber] as FileVersion;

            return latestVersion;
        }

        public static int GetLatestVersionNumberFromList(SortedList fileVersions)
        {
            // Starting at -1 makes -1 the result for an empty list; each key is cast to int by the
            // foreach, so non-int keys throw.
            int latestNumber = -1;

            foreach (int versionNumber in fileVersions.Keys)
            {
                if (versionNumber > latestNumber)
                    latestNumber = versionNumber;
            }

            return latestNumber;
        }

        public interface IFactory
        {
            FileVersion Create(ServerState serverState, Files fileServices);
        }

		/// <summary>
		/// Read-only view over a FileAssocRestric record, built either from a server record or
		/// locally from a reason code and file details.
		/// </summary>
		public class DependencyRestriction
		{
			private Connectivity.Proxies.Document.DocumentServiceProxy.FileAssocRestric m_serverState;
			/// <summary>
			/// Values are 1, 2 and 3; Code casts the stored int back, so other server codes come
			/// through as unnamed enum values.
			/// </summary>
			public enum Reason { HasCircularDependency=1,IsCheckedOut,IsAutoAttached};

			public DependencyRestriction(Connectivity.Proxies.Document.DocumentServiceProxy.FileAssocRestric state)
			{
				m_serverState = state;
			}

			public DependencyRestriction(Reason code, string info, long fileId, string name)
			{
				m_serverState = new Connectivity.Proxies.Document.DocumentServiceProxy.FileAssocRestric();
				m_serverState.Code = (int)code;
				m_serverState.Info = info;
				m_serverState.FileId = fileId;
				m_serverState.FileName = name;
			}

			public Reason Code{ get{ return (Reason)m_serverState.Code; } }

			public string Info{ get{ return m_serverState.Info; } }

			public long Version{ get{ return m_serverState.FileId; } }

			public string Name{ get{ return m_serverState.FileName; } }
		}

		/// <summary>
		/// One parent-to-child link between versions, with a flag for manually added links and a
		/// link type string; it is immutable after construction.
		/// </summary>
		public class Dependency
		{
			private FileVersion m_parent;
			private FileVersion m_child;
			private bool m_manualAdd;
			private string m_linkType;

			public Dependency(FileVersion parent, FileVersion child, bool manualAdd, string linkType)
			{
				m_parent = parent;
				m_child = child;
				m_manualAdd = manualAdd;
				m_linkType = linkType;
			}

			public FileVersion Parent
			{
				get{return m_parent;}
			}

			public FileVersion Child
			{
				get{return m_child;}
			}

			public bool IsManulAdd
			{
				get{return m_manualAdd;}
			}

			public string LinkType
			{
				get{ return m_linkType; }
			}

			public override int GetHashCode()
			{
				// returns an answer we hope is unique but does not throw overflow
				// without grossly more complex code

				long answer = (m_parent.VersionId << 32) ^ m_child.VersionId;
				// The inversion keeps manual and automatic links between the same pair apart, as
				// Equals does. For parent 2 and child 5, answer is (2 << 32) ^ 5 = 8589934597, or
				// -8589934598 when manual.
				if( m_manualAdd ) answer = ~answer;

				return answer.GetHashCode();
			}

			public override bool Equals(object obj)
			{
				// Any Dependency subclass can compare equal here, because the check uses "as"
				// rather than an exact type test.
				if( obj == null ) return false;

				Dependency dep = obj as Dependency;
				if( dep == null ) return false;

				// Parent and child are compared by VersionId; LinkType takes no part in equality.
				return this.m_parent.VersionId == dep.m_parent.VersionId
					&& this.m_child.VersionId == dep.m_child.VersionId
					&& this.m_manualAdd == dep.m_manualAdd;
			}

			/// <summary>
			/// Splits links by IsManulAdd: manual links go to the attach arrays and the others to
			/// the depend arrays. Ids and link types stay paired by index. For [auto A, manual B,
			/// auto C] the depend ids are [A, C] and the attach ids are [B]. A null input gives
			/// four empty arrays, and these four arrays match the parameters of Folders.AddFile.
			/// </summary>
			public static void ConvertToIdArrays(Dependency[] fileVersionDependencies,
			   out long[] dependFileIds, out string[] dependFileSources,
			   out long[] attachFileIds, out string[] attachFileSources)
			{
				ArrayList dependFileIdsArr = new ArrayList();
				ArrayList dependFileSourcesArr = new ArrayList();
				ArrayList attachFileIdsArr = new ArrayList();
				ArrayList attachFileSourcesArr = new ArrayList();

				if( null != fileVersionDependencies )
				{
					for( int ii = 0; ii < fileVersionDependencies.Length; ii++ )
					{
						Dependency dependencyLink = fileVersionDependencies[ ii ];
						if( dependencyLink.IsManulAdd )
						{
							attachFileIdsArr.Add( dependencyLink.Child.Id );
							attachFileSourcesArr.Add( dependencyLink.LinkType );
						}
						else
						{
							dependFileIdsArr.Add( dependencyLink.Child.Id );
							dependFileSourcesArr.Add( dependencyLink.LinkType );
						}
					}
				}

				// ToArray(typeof(long)) needs every element to be a boxed long, which Child.Id
				// guarantees.
				dependFileIds = (long[])dependFileIdsArr.ToArray(typeof(long));
				dependFileSources = (string[])dependFileSourcesArr.ToArray(typeof(string));
				attachFileIds = (long[])attachFileIdsArr.ToArray(typeof(long));
				attachFileSources = (string[])attachFileSourcesArr.ToArray(typeof(string));
			}
		}

		/// <summary>
		/// Asks for parents and children recursively at their stored versions; an empty service
		/// result becomes an empty list.
		/// </summary>
		public System.Collections.ArrayList GetAllFileVersionDependencies( File.Attributes fileAttribs )
		{
            System.Collections.ArrayList[] dependencies = this.FileVersionServices.GetDependencyAssociations(new FileVersion[] { this }, FileVersion.DependencyRelationEnum.All, true, false, fileAttribs);

            if (dependencies.Length > 0)
                return dependencies[0];
            else
                return new System.Collections.ArrayList();
		}

		/// <summary>
		/// Compares the recursive child links at their stored versions with the same links resolved
		/// to latest versions. Because ids are version ids, a child with a newer version changes
		/// its id: stored {10, 11} against latest {10, 12} returns false at 12.
		/// </summary>
		public bool AreLinksLatest()
		{
			// get children
			ArrayList children_1 = GetChildDependencies(true, false, Connectivity.Services.Document.File.Attributes.Hidden);

			// get latest children
			ArrayList children_2 = GetChildDependencies(true, true, Connectivity.Services.Document.File.Attributes.Hidden);

			if (children_1.Count != children_2.Count)
				return false;
			else
			{
				// Used only as a set of child version ids; the stored value 1 is never read.
				Hashtable children = new Hashtable();

				foreach (FileVersion.Dependency dep in children_1)
					children[dep.Child.Id] = 1;

				foreach (FileVersion.Dependency dep in children_2)
					if (children.ContainsKey(dep.Child.Id) == false)
						return false;

				return true;
			}
		}

		/// <summary>
		/// Looks only at direct children, not recursively, and returns the first
		/// DesignVisualization child named after this version plus ".dwf", compared
		/// case-insensitively. For "Part1.ipt" it matches "Part1.ipt.dwf"; it returns null when
		/// there is no match.
		/// </summary>
		public FileVersion GetAssociatedDWFFileVersion(  )
		{
			FileVersion dwfFile = null;
			string fileName = this.Name + ".dwf";
			// get children
			ArrayList children = GetChildDependencies( File.Attributes.Hidden );

			foreach( FileVersion.Dependency dep in children )
			{
				if( Proxies.Document.DocumentServiceProxy.FileClassification.DesignVisualization == dep.Child.FileClass )
				{
					// Check that the file name is this file's name with a .dwf extension.
					if( string.Compare( fileName, dep.Child.Name, true ) == 0 )
					{
						dwfFile = dep.Child;
						break;
					}
				}
			}
			return dwfFile;
		}


		/// <summary>
		/// Pairs a version with a virtual path string. Equality and hashing use only the File, so
		/// two paths to the same file compare equal whatever their path text or version.
		/// </summary>
		public class Path
		{
			private FileVersion	m_fileVersion;
			private string		m_path;

			public Path( FileVersion fileVersion, string path )
			{
				m_fileVersion	= fileVersion;
				m_path			= path;
			}

			public File File
			{
				get{ return FileVersion.File; }
			}

			public FileVersion FileVersion
			{
				get{ return m_fileVersion; }
			}

			public string VirtualPath
			{
				get{ return m_path; }
			}

			public override bool Equals(object obj)
			{
				if( obj == null || obj.GetType() != this.GetType() )
					return false;

				return( ((Path)obj).File.Equals( this.File ) );
			}

			public override int GetHashCode()
			{
				return m_fileVersion.File.GetHashCode();
			}
		}



		// Standardizes the methods of retrieving dependency/path associations
		public enum DependencyRelationEnum
		{
			/// <summary>
			/// Only four distinct values exist: None -1, Children 0, Parents 1 and All 2; the other
			/// names are aliases.
			/// </summary>
			None = -1,
			Children = 0,
			Parents = 1,
			All = 2,
			ParentsAndChildren = All,
			Parent = Parents,
			Child = Children,
			ParentDependencies = Parents
		}


        /// <summary>
        /// Always recursive; like the methods below, it passes this version alone and returns the
        /// first result list, or an empty list when the service returns none.
        /// </summary>
        public System.Collections.ArrayList GetPathsByDependencies(FileVersion.DependencyRelationEnum relations, bool getlatest, Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] childPaths = this.FileVersionServices.GetPathAssociations(new FileVersion[] { this }, relations, true, getlatest, fileAttribs);

            if (childPaths.Length > 0)
                return childPaths[0];
            else
                return new System.Collections.ArrayList();
        }

        public System.Collections.ArrayList GetChildPaths(bool recurse, bool getLatest, Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] childPaths = this.FileVersionServices.GetPathAssociations(new FileVersion[]{ this }, FileVersion.DependencyRelationEnum.Children, recurse, getLatest, fileAttribs);

            if (childPaths.Length > 0)
                return childPaths[0];
            else
                return new System.Collections.ArrayList();
        }

        /// <summary>
        /// Only direct children, without recursion, at their stored versions.
        /// </summary>
        public System.Collections.ArrayList GetChildDependencies(Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] children = this.FileVersionServices.GetDependencyAssociations(new FileVersion[] { this }, FileVersion.DependencyRelationEnum.Children, false, false, fileAttribs);

            if (children.Length > 0)
                return children[0];
            else
                return new System.Collections.ArrayList();
        }

        public System.Collections.ArrayList GetChildDependencies(bool recurse, bool getLatest, Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] children = this.FileVersionServices.GetDependencyAssociations(new FileVersion[] { this }, FileVersion.DependencyRelationEnum.Children, recurse, getLatest, fileAttribs);

            if (children.Length > 0)
                return children[0];
            else
                return new System.Collections.ArrayList();
        }

        /// <summary>
        /// Only direct parents, without recursion, at their stored versions.
        /// </summary>
        public System.Collections.ArrayList GetParentDependencies(Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] parents = this.FileVersionServices.GetDependencyAssociations(new FileVersion[] { this }, FileVersion.DependencyRelationEnum.Parents, false, false, fileAttribs);

            if (parents.Length > 0)
                return parents[0];
            else
                return new System.Collections.ArrayList();
        }

        public System.Collections.ArrayList GetParentDependencies(bool recurse, bool getLatest, Connectivity.Services.Document.File.Attributes fileAttribs)
        {
            System.Collections.ArrayList[] parents = this.FileVersionServices.GetDependencyAssociations(new FileVersion[] { this }, FileVersion.DependencyRelationEnum.Parents, recurse, getLatest, fileAttribs);

            if (parents.Length > 0)
                return parents[0];
            else
                return new System.Collections.ArrayList();
        }

        // Gets a list of DependencyRestriction objects
        public System.Collections.ArrayList GetChildDependencyRestrictions(Dependency[] dependencies)
        {
            return FileVersionServices.GetChildDependencyRestrictions(this, dependencies);
        }

	}

}
