/*
 * Wraps document-service proxy objects in client classes for file paths, file-version purging,
 * files with their versions and restrictions, property items, groups and definitions, and search
 * conditions. A File holds a proxy File as its server state plus a Files service, and most of its
 * operations hand themselves to that service. When a call returns a FileVersion, assigning it
 * through the FileVersion setter replaces the server state and clears the cached version and
 * parent folders. PurgeServer raises BeginCall, calls DocumentServiceMethods, and wraps each
 * returned record, so a null reply gives an empty result. File and Folder wrappers are built
 * through the factories held by the services, so which concrete type comes back depends on the
 * factory used.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Proxies.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Utils;

namespace Connectivity.Services.Document
{
    /// <summary>
    /// Pairs one file with the folder it sits in. Each constructor gives the path its own File
    /// object and points that object's FilePath back at this path.
    /// </summary>
    public class FilePath
    {
        /// <summary>
        /// Always a File that this path created or cloned, never the caller's instance, so setting
        /// its FilePath does not touch a wrapper held elsewhere.
        /// </summary>
        private File m_file;
        /// <summary>
        /// Built by Folder.Create or cloned from the caller's folder, so it is likewise separate
        /// from the caller's object.
        /// </summary>
        private Folder m_folder;

        /// <summary>
        /// Builds both wrappers through the services on fileServcies. A null fileServcies throws
        /// inside File.Create before any field is set.
        /// </summary>
        internal FilePath(Connectivity.Proxies.Document.DocumentServiceProxy.File file, Connectivity.Proxies.Document.DocumentServiceProxy.Folder folder, Files fileServcies)
        {
            // The file keeps a back reference to this path, so File.FilePath points at the path
            // that created it.
            m_file = Services.Document.File.Create(file, fileServcies);
            m_file.FilePath = this;
            // Uses the FolderServices held by the same Files instance, so the file and folder
            // wrappers work against one set of services.
            m_folder = Services.Document.Folder.Create(folder, fileServcies.FolderServices);
        }

        /// <summary>
        /// Unpacks the proxy file and folder pair and delegates to the constructor above.
        /// </summary>
        internal FilePath(FileFolder filePath, Files fileServcies)
            : this(filePath.File, filePath.Folder, fileServcies)
        {
        }

        /// <summary>
        /// Used by callers that already hold wrappers. A null file or folder throws on Clone.
        /// </summary>
        public FilePath(File file, Folder folder)
        {
            // Copies are taken so this path does not share state with the caller's file and
            // folder; only the copy gets the back reference.
            this.m_file = file.Clone();
            this.m_file.FilePath = this;
            this.m_folder = folder.Clone();
        }

        public File File
        {
            get { return m_file; }
        }

        public Folder Folder
        {
            get { return m_folder; }
        }

        /// <summary>
        /// Example: a folder FullName of "Designs/Parts" and a file named "a.txt" give
        /// "Designs/Parts/a.txt".
        /// </summary>
        public string FullName
        {
            // Joins with '/', so a folder FullName with a trailing slash gives a doubled
            // separator.
            get { return m_folder.FullName + '/' + m_file.Name; }
        }
    }
    
    /// <summary>
    /// Purge calls on file versions; PURGERESTRICTION picks the restriction type built from each
    /// server record.
    /// </summary>
    public sealed class PurgeServer<PURGERESTRICTION> : Server.Base
        where PURGERESTRICTION : Purge.Restriction, new()
    {
        /// <summary>
        /// Handed to each Purge.Status, so every status resolves files through the same Files
        /// service as the rest of the vault.
        /// </summary>
        private Files m_fileServices = null;

        /// <summary>
        /// In Service this is built only after Files has been linked to the folder and version
        /// services, so the statuses it creates get the finished Files instance.
        /// </summary>
        internal PurgeServer(SecurityContext securityContext, Files fileServices)
            : base(securityContext)
        {
            m_fileServices = fileServices;
        }

        /// <summary>
        /// Asks the server which versions of the given masters cannot be purged under keepCount,
        /// minAge and exclude. Each record goes through Purge.Restriction.Create, so every element
        /// is of the caller's PURGERESTRICTION type.
        /// </summary>
        public PURGERESTRICTION[] GetFilePurgeRestrictionsByMasterIds(long[] fileMasterIds, int keepCount, int minAge, string exclude)
        {
            // BeginCall is raised before the request is sent, so a handler runs even when the
            // server call then throws.
            BeginCall(this, EventArgs.Empty);
            List<PURGERESTRICTION> restrictions = new List<PURGERESTRICTION>();
            // A null reply from the server gives an empty array, not null.
            FileDelRestricEx[] serverRestrictions = DocumentServiceMethods.GetFileVersionDeleteRestrictionsByMasterIds(SecurityContext, fileMasterIds, keepCount, minAge, exclude);
            if (serverRestrictions != null)
            {
                for (int i = 0; i < serverRestrictions.Length; i++)
                {
                    // Records are wrapped one by one in server order, and the result array keeps
                    // that order.
                    PURGERESTRICTION restriction = Purge.Restriction.Create<PURGERESTRICTION>(serverRestrictions[i]);
                    restrictions.Add(restriction);
                }
            }
            return restrictions.ToArray();
        }

        /// <summary>
        /// Same as the master-id query but keyed by individual file version ids, with no keep
        /// count, age or exclude filter. A null reply again gives an empty array.
        /// </summary>
        public PURGERESTRICTION[] GetFilePurgeRestrictionsByIterationIds(long[] fileVersionIds)
        {
            BeginCall(this, EventArgs.Empty);
            List<PURGERESTRICTION> restrictions = new List<PURGERESTRICTION>();
            FileDelRestricEx[] serverRestrictions = DocumentServiceMethods.GetFileVersionDeleteRestrictionsByFileIds(SecurityContext, fileVersionIds);
            if (serverRestrictions != null)
            {
                for (int i = 0; i < serverRestrictions.Length; i++)
                {
                    PURGERESTRICTION restriction = Purge.Restriction.Create<PURGERESTRICTION>(serverRestrictions[i]);
                    restrictions.Add(restriction);
                }
            }
            return restrictions.ToArray();
        }

        /// <summary>
        /// keepCount and minAge are passed to the server unchanged; a null reply gives an empty
        /// collection.
        /// </summary>
        public ICollection<Purge.Status> PurgeFilesByMasterIds(long[] fileMasterIds, int keepCount, int minAge, string comment)
        {
            // Raised before the delete request, as in the restriction queries.
            BeginCall(this, EventArgs.Empty);
            List<Purge.Status> statuses = new List<Purge.Status>();
            FileDelStatus[] serverStatuses = DocumentServiceMethods.DeleteFileVersionsByMasterIds(SecurityContext, fileMasterIds, keepCount, minAge, comment);
            if (serverStatuses != null)
            {
                for (int i = 0; i < serverStatuses.Length; i++)
                {
                    // Each status wraps one server record and carries m_fileServices for its file
                    // lookups.
                    statuses.Add(new Purge.Status(serverStatuses[i], m_fileServices));
                }
            }
            return statuses;
        }

        /// <summary>
        /// Purges exactly the listed version ids, with no keep or age rule. Statuses come back in
        /// server order, and a null reply gives an empty list.
        /// </summary>
        public ICollection<Purge.Status> PurgeFilesByIterationIds(long[] fileVersionIds)
        {
            BeginCall(this, EventArgs.Empty);
            List<Purge.Status> statuses = new List<Purge.Status>();
            FileDelStatus[] serverStatuses = DocumentServiceMethods.DeleteFileVersions(SecurityContext, fileVersionIds);
            if (serverStatuses != null)
            {
                for (int i = 0; i < serverStatuses.Length; i++)
                {
                    statuses.Add(new Purge.Status(serverStatuses[i], m_fileServices));
                }
            }
            return statuses;
        }

        /// <summary>
        /// Same shape as PurgeFilesByIterationIds but calls the unconditional delete on the server.
        /// </summary>
        public ICollection<Purge.Status> PurgeFilesByIterationIdsUnconditional(long[] fileVersionIds)
        {
            BeginCall(this, EventArgs.Empty);
            List<Purge.Status> statuses = new List<Purge.Status>();
            FileDelStatus[] serverStatuses = DocumentServiceMethods.DeleteFileVersionsUnconditional(SecurityContext, fileVersionIds);
            if (serverStatuses != null)
            {
                for (int i = 0; i < serverStatuses.Length; i++)
                {
                    statuses.Add(new Purge.Status(serverStatuses[i], m_fileServices));
                }
            }
            return statuses;
        }

        /// <summary>
        /// Unconditional form of PurgeFilesByMasterIds. It takes the same parameters and builds the
        /// result the same way, but calls the unconditional delete on the server.
        /// </summary>
        public ICollection<Purge.Status> PurgeFilesByMasterIdsUnconditional(long[] fileMasterIds, int keepCount, int minAge, string comment)
        {
            BeginCall(this, EventArgs.Empty);
            List<Purge.Status> statuses = new List<Purge.Status>();
            FileDelStatus[] serverStatuses = DocumentServiceMethods.DeleteFileVersionsByMasterIdsUnconditional(SecurityContext, fileMasterIds, keepCount, minAge, comment);
            if (serverStatuses != null)
            {
                for (int i = 0; i < serverStatuses.Length; i++)
                {
                    statuses.Add(new Purge.Status(serverStatuses[i], m_fileServices));
                }
            }

            return statuses;
        }
    }

    /// <summary>
    /// Client view of one file at its loaded version. The read-only properties come straight from
    /// the proxy File, while the version cache, the parent-folder cache and the FilePath back
    /// reference live on the wrapper.
    /// </summary>
    public class File
    {
        /// <summary>
        /// Flag values can be combined; for example Hidden | Commented is 0x1 | 0x8 = 0x9.
        /// </summary>
        [Flags]
        public enum Attributes
        {
            None = 0x0,
            Hidden = 0x1,
            Referenced = 0x2,
            AssociationStatusKnown = 0x4,
            Commented = 0x8,
            Dep_Synched = 0x10,
            HeadFile = 0x20,
        }

        public enum RenameSettings
        {
            None = 0x0,
            UseNamingScheme = 0x1,
        }

        private Files m_fileServices = null;
        /// <summary>
        /// Replaced as a whole by ResetServerState or by the checkout and check-in methods. The
        /// getters read from it without null checks, so a null proxy makes them throw.
        /// </summary>
        private Connectivity.Proxies.Document.DocumentServiceProxy.File m_serverState = null;
        private FilePath m_filePath;
        /// <summary>
        /// Cache for the FileVersion getter; null means it has not been built yet or was cleared by
        /// a reset.
        /// </summary>
        private FileVersion m_fileVersion = null;
        /// <summary>
        /// Cache for the ParentFolders getter; null means it has not been fetched since the last
        /// reset.
        /// </summary>
        private Folder[] m_parentFolders = null;

        /// <summary>
        /// Factory implements this, and Files exposes one as FileFactory. Create goes through it so
        /// that subclasses of File can be produced.
        /// </summary>
        public interface IFactory
        {
            File Create(ServerState serverState, Files fileServices);
        }

        /// <summary>
        /// Only the proxy File inside serverState is kept; cached version and parent folders start
        /// empty.
        /// </summary>
        protected internal File(ServerState serverState, Files fileServices)
        {            
            m_fileServices = fileServices;
            // Reads only serverState.File. A ServerState built from a folder or purge record
            // leaves this null, and every getter would then throw.
            ResetServerState(serverState.File);
        }

        /// <summary>
        /// Goes through the factory on fileServices, so the concrete type returned depends on that
        /// factory.
        /// </summary>
        public static File Create(Connectivity.Proxies.Document.DocumentServiceProxy.File serverState, Files fileServices)
        {
            // A null fileServices throws here.
            File.IFactory factory = fileServices.FileFactory;
            return factory.Create(new ServerState(serverState), fileServices);
        }

        internal File Clone()
        {
            // With the default factory the clone wraps the same proxy File, so changes written to
            // it, such as OnSite, show in both wrappers. Caches and FilePath are not copied.
            return Create(m_serverState, m_fileServices);
        }

        internal ServerState ServerState
        {
            get
            {
                // Returns a new wrapper each time around the same proxy object.
                return new ServerState(m_serverState);
            }
        }
        /// <summary>
        /// Any change of server state drops the cached FileVersion and ParentFolders, so they are
        /// fetched again on next access.
        /// </summary>
        internal void ResetServerState(Connectivity.Proxies.Document.DocumentServiceProxy.File serverState)
        {
            m_serverState = serverState;
            m_fileVersion = null;
            m_parentFolders = null;
        }

        /// <summary>
        /// Adopts the proxy of another File wrapper and clears this wrapper's caches in the same
        /// way as the proxy overload.
        /// </summary>
        protected void ResetServerState(File refreshedFile)
        {
            ResetServerState(refreshedFile.m_serverState);
        }

        public string Name
        {
            get
            {
                return m_serverState.Name;
            }
        }

        public bool Hidden
        {
            get
            {
                return m_serverState.Hidden;
            }
        }

        public bool Cloaked
        {
            get
            {
                return m_serverState.Cloaked;
            }
        }

        public bool Locked
        {
            get
            {
                return m_serverState.Locked;
            }
        }
        /// <summary>
        /// Id is the master id, stable across versions; VersionId is the id of the current version.
        /// </summary>
        public long Id
        {
            get { return MasterId; }
        }
        internal long VersionId
        {
            get { return m_serverState.Id; }
        }

        internal bool OnSite
        {
            get { return m_serverState.IsOnSite; }
            // Writes into the proxy, so any wrapper or clone that shares that proxy sees the
            // change.
            set { m_serverState.IsOnSite = value; }
        }

        public long MasterId
        {
            get
            {
                return m_serverState.MasterId;
            }
        }

        public bool CheckedOut
        {
            get
            {
                return m_serverState.CheckedOut;
            }
        }

        public long CheckedOutFolderId
        {
            get
            {
                return m_serverState.CkOutFolderId;
            }
        }

        public string CheckedOutMachine
        {
            get
            {
                return m_serverState.CkOutMach;
            }
        }

        public string CheckedOutSpec
        {
            get
            {
                return m_serverState.CkOutSpec;
            }
        }

        internal DateTime CreateDate
        {
            get { return m_serverState.CreateDate; }
        }

        internal Int64 CreateUserId
        {
            get { return m_serverState.CreateUserId; }
        }

        internal string CreateUserName
        {
            get { return m_serverState.CreateUserName; }
        }

        public bool NeedsUpdating
        {
            // True only for FileStatus.NeedsUpdating; every other status reads as false.
            get { return m_serverState.FileStatus == FileStatus.NeedsUpdating; }
        }

        internal long FileSize
        {
            get { return m_serverState.FileSize; }
        }
        public int MaxCheckedInVersionNumber
        {
            get { return m_serverState.MaxCkInVerNum; }
        }

        public string FileStatusString
        {
            // Enum name of the status; for example NeedsUpdating gives "NeedsUpdating".
            get { return m_serverState.FileStatus.ToString(); }
        }

        public FileStatus FileStatus
        {
            get { return m_serverState.FileStatus; }
        }

        public override bool Equals(object obj)
        {
            // Objects are equal only when their runtime types match exactly and they have the
            // same MasterId.
            if (obj == null || obj.GetType() != this.GetType())
            {
                return false;
            }
            // The loaded version plays no part, so two wrappers on different versions of one
            // master compare equal.
            return ((File)obj).MasterId == this.MasterId;
        }

        /// <summary>
        /// Agrees with Equals because both use only MasterId.
        /// </summary>
        public override int GetHashCode()
        {
            // Hashes the full 64-bit MasterId.
            return this.MasterId.GetHashCode();
        }

        /// <summary>
        /// A plain field. FilePath's constructors set it, and nothing here checks that the path's
        /// File is this object.
        /// </summary>
        public FilePath FilePath
        {
            get { return m_filePath; }
            set { m_filePath = value; }
        }
        
        public FileVersion FileVersion
        {
            get
            {
                if (m_fileVersion == null)
                {
                    // Built lazily from the current server state and cached until the next
                    // ResetServerState.
                    m_fileVersion = Services.Document.FileVersion.Create(m_serverState, m_fileServices);
                }
                return m_fileVersion;
            }
            set
            {
                // Setting a version moves this file onto that version's server state; the reset
                // clears the cache, so the value is assigned after it.
                ResetServerState(value.FileServerState.m_serverState);
                m_fileVersion = value;
            }
        }

        /// <summary>
        /// The first read asks Files for the parents and caches them until the next
        /// ResetServerState, which the checkout, check-in and version methods trigger.
        /// </summary>
        public Folder[] ParentFolders
        {
            get
            {
                if (m_parentFolders == null)
                {
                    // If Files returns null the cache stays empty, so the next read asks the
                    // server again.
                    m_parentFolders = m_fileServices.GetParentFolders(this);
                }
                return m_parentFolders;
            }
            set
            {
                // Only fills an empty cache; a value already cached is kept and the new one is
                // ignored.
                if (m_parentFolders == null)
                {
                    m_parentFolders = value;
                }
            }
        }

        /// <summary>
        /// Lets callers test the cache without setting off the server request that the getter would
        /// make.
        /// </summary>
        public bool HasCachedParentFolders
        {
            get
            {
                return m_parentFolders != null;
            }
        }

        public override string ToString()
        {
            return Name;
        }

        public ArrayList GetVersions()
        {
            // Files builds the list from this wrapper, so its MasterId and loaded state decide
            // which versions come back.
            ArrayList versions = m_fileServices.GetFileVersions(this);
            // Sorted with the versions' own comparison, which GetUncheckedoutVersions relies on to
            // put the newest version last.
            versions.Sort();
            return versions;
        }

        public object GetPropertyValue(long propertyId)
        {      
            object result = null;
            // Reads by the current version's id, so the result depends on which version is loaded.
            ArrayList properties = m_fileServices.GetProperties(new long[] { this.FileVersion.Id }, new long[] { propertyId });
            // Any result count other than exactly one returns null.
            if (properties.Count == 1)
            {
                // Entries of any other type also give null.
                File.Property.Item item = properties[0] as File.Property.Item;
                if (item != null)
                {
                    result = item.Value;
                }
            }
            return result;
        }

        public long CheckedOutUserId
        {
            get { return m_serverState.CkOutUserId; }
        }
        
        internal int VersionNumber
        {
            get { return m_serverState.VerNum; }
        }

        internal long Checksum
        {
            get { return m_serverState.Cksum; }
        }

        internal string Comment
        {
            get { return m_serverState.Comm; }
        }

        internal FileClassification FileClass
        {
            get { return m_serverState.FileClass; }
            set { m_serverState.FileClass = value; }
        }

        /// <summary>
        /// Both restriction queries pass this wrapper to Files and return its list without changes.
        /// </summary>
        public ArrayList GetDeleteRestrictions()
        {
            return m_fileServices.GetFileDeleteRestrictions(this);
        }

        public ArrayList GetFileLockRestrictions()
        {
            return m_fileServices.GetFileLockRestrictions(this);
        }

        public void ShareFile(Folder destinationFolder)
        {
            m_fileServices.ShareFile(this,destinationFolder);
        }

        public void MoveFile(Folder sourceFolder, Folder destinationFolder)
        {
            m_fileServices.MoveFile(this, sourceFolder, destinationFolder);
        }

        /// <summary>
        /// One lock restriction on a file master. The master id comes from the caller, not from the
        /// server record.
        /// </summary>
        public class LockRestriction
        {
            private long m_fileMasterId;
            private FileLockRestric m_serverState;

            public enum Reason
            {
                IsCheckedOut = 1,
            }

            internal LockRestriction(long fileMasterId, FileLockRestric state)
            {
                m_fileMasterId = fileMasterId;
                m_serverState = state;
            }

            public Int64 FileMasterId
            {
                get { return m_fileMasterId; }
            }

            public File.LockRestriction.Reason Code
            {
                // Raw code cast with no check; codes other than 1 keep their number but match no
                // named member.
                get { return (File.LockRestriction.Reason)m_serverState.Code; }
            }

            public string Info
            {
                get { return m_serverState.Info; }
            }
        }

        /// <summary>
        /// One reason a file cannot be deleted, taken from a server record.
        /// </summary>
        public class DeleteRestriction
        {
            /// <summary>
            /// The values skip from 6 to 9, so server codes 7 and 8 cast to Reason values that have
            /// no name.
            /// </summary>
            public enum Reason
            {
                HasDependents = 1,
                IsCheckedOut = 0x2,
                IsLinkedToParentItem = 0x3,
                IsAttachedToParentItem = 0x4,
                FileIsLabeled = 0x5,
                IsLocked = 0x6,
                HasSharedParent = 0x9,
            }
            private FileDelRestric m_serverState;

            internal DeleteRestriction(FileDelRestric state)
            {
                m_serverState = state;
            }

            public File.DeleteRestriction.Reason Code
            {
                get { return (File.DeleteRestriction.Reason)m_serverState.Code; }
            }

            public string Info
            {
                get { return m_serverState.Info; }
            }
        }

        /// <summary>
        /// Example: a checked-out file with version 4 loaded and MaxCheckedInVersionNumber 4
        /// fetches nothing; with version 3 loaded it fetches; a file that is not checked out always
        /// fetches.
        /// </summary>
        public void GetLatestFileVersion()
        {
            // Fetches unless the file is checked out and its loaded version already equals the
            // highest checked-in number.
            if (!this.CheckedOut || this.FileVersion.VersionNumber != this.MaxCheckedInVersionNumber)
            {
                // Assigning through the setter resets the server state and caches to the fetched
                // version.
                this.FileVersion = m_fileServices.GetLatestFileVersion(this);
            }
        }

        /// <summary>
        /// Replaces this wrapper's state with the requested version, so Name, CheckedOut and the
        /// other getters then describe that version.
        /// </summary>
        public FileVersion GetFileVersion(int versionNumber)
        {
            this.FileVersion = m_fileServices.GetFileVersion(this, versionNumber);
            return this.FileVersion;
        }

        public void CheckoutLatestFileVersion(Folder containingFolder, String machineName, String localSpec, String comment, String downloadPath, DocumentServiceMethods.IMultiSiteSyncProvider askToAllowSynch)
        {
            FileVersion spec = m_fileServices.CheckoutLatestFileVersion(containingFolder, this, machineName, localSpec, comment, downloadPath, askToAllowSynch);
            // A null result leaves the loaded version and state unchanged.
            if (spec != null)
            {
                this.FileVersion = spec;
                // The setter has already reset state from spec; this assignment does it again
                // directly.
                this.m_serverState = this.FileVersion.FileServerState.m_serverState;
            }
        }

        public void UndoCheckout(String downloadToPath)
        {
            // There is no null check here: a null result from Files throws inside the FileVersion
            // setter.
            this.FileVersion = m_fileServices.UndoCheckout(this, downloadToPath);
            this.m_serverState = this.FileVersion.FileServerState.m_serverState;          
        }

        public ArrayList GetUncheckedoutVersions()
        {
            ArrayList versions = this.GetVersions();
            
            // Only valid when the sorted list ends with the checked-out version; an empty list
            // would throw here.
            if (this.CheckedOut)
                versions.RemoveAt(versions.Count - 1); //Don't count the checked out version.
            
            return versions;
        }
                     
        public void CheckinFileVersionWithDependencies(String comment, bool keepCheckedOut, String fullPathFileName, FileVersion.Dependency[] fileVersionDependencies, BOMData bomData, bool copyBOMForward)
        {
            // The null between the dependencies and bomData fills a Files parameter that this
            // method does not expose. The new version then replaces the state in the same way as
            // after checkout.
            this.FileVersion = m_fileServices.CheckinFileWithDependencies(this, comment, keepCheckedOut, fullPathFileName, fileVersionDependencies, null, bomData, copyBOMForward);            
            this.m_serverState = this.FileVersion.FileServerState.m_serverState;
        }

        public FileVersion GetLatestUncheckedoutVersion()
        {
            ArrayList versions = this.GetUncheckedoutVersions();
            // Throws when no unchecked-out versions remain, for example a list of one that is
            // checked out.
            return versions[versions.Count - 1] as FileVersion;
        }

        /// <summary>
        /// Container for the Item, Group and Definition types; an instance holds no data.
        /// </summary>
        public class Property
        {
            public Property()
            {
            }

            /// <summary>
            /// One property value on a file, wrapping a proxy PropInst.
            /// </summary>
            public class Item
            {
                private PropInst m_serverState;

                internal Item(PropInst state)
                {
                    m_serverState = state;
                }

                /// <summary>
                /// Starts with a null value; the entity id is the master id, even though
                /// FileVersionId reads the same field.
                /// </summary>
                public Item(File file, long id, Definition propDef)
                {
                    m_serverState = new PropInst();
                    m_serverState.EntityId = file.MasterId;
                    m_serverState.PropDefId = id;
                    m_serverState.Val = null;
                    // With no definition the value type is left null.
                    m_serverState.ValTyp = propDef == null ? null : propDef.DataType;
                }

                /// <summary>
                /// Returns EntityId, which holds the master id for items built by the public
                /// constructor.
                /// </summary>
                public long FileVersionId
                {
                    get { return m_serverState.EntityId; }
                }

                public long PropertyDefinitionId
                {
                    get { return m_serverState.PropDefId; }
                }

                public object Value
                {
                    get { return m_serverState.Val; }
                }

                public string ValueType
                {
                    get { return m_serverState.ValTyp; }
                }
            }

            /// <summary>
            /// Groups property definitions under a display name and a column name. The definitions
            /// live in the group's own ArrayList, and the proxy's PropDefArray is read only when a
            /// server group is wrapped.
            /// </summary>
            public class Group
            {
                /// <summary>
                /// Negative ids mark groups the server has not stored: -2 for a group made locally,
                /// -1 for the default group.
                /// </summary>
                private const int NEW_GROUP_ID = -2;
                private const int DEFAULT_GROUP_ID = -1;

                /// <summary>
                /// Kept only on the wrapper; nothing here reads it from or writes it to the proxy
                /// group.
                /// </summary>
                private long m_usageCount = 0;
                private PropGrp m_serverState = null;
                private ArrayList m_children = new ArrayList();
                /// <summary>
                /// Kept only on the wrapper and not copied into the proxy group.
                /// </summary>
                private string m_dataType = String.Empty;

                /// <summary>
                /// Wraps each server definition in a Definition, so the children can be edited
                /// through the list.
                /// </summary>
                internal Group(PropGrp state)
                {
                    m_serverState = state;
                    // Throws if the server sent a null definition array.
                    foreach (PropDef child in m_serverState.PropDefArray)
                    {
                        m_children.Add(new Definition(child));
                    }
                }

                /// <summary>
                /// Creates a group for local use; nothing is sent to the server here.
                /// </summary>
                public Group(string displayName, string columnName, string dataType)
                {
                    m_serverState = new PropGrp();
                    m_serverState.DispName = displayName;
                    m_serverState.SysName = columnName;
                    m_serverState.Id = NEW_GROUP_ID;
                    // PropDefArray stays null; children live only in m_children until sent through
                    // BuildPropertyDefinitions.
                    m_serverState.PropDefArray = null;
                    m_dataType = dataType;
                }

                /// <summary>
                /// Returns the children's own proxy objects rather than copies, so later edits to a
                /// Definition show up in the returned array.
                /// </summary>
                public Connectivity.Proxies.Document.DocumentServiceProxy.PropDef[] BuildPropertyDefinitions()
                {
                    Connectivity.Proxies.Document.DocumentServiceProxy.PropDef[] propDefServerState = new Connectivity.Proxies.Document.DocumentServiceProxy.PropDef[m_children.Count];
                    for (int i = 0; i < m_children.Count; i++)
                    {
                        File.Property.Definition child = m_children[i] as File.Property.Definition;
                        // Items that are not Definition give null here and throw.
                        propDefServerState[i] = child.ServerState;
                    }
                    return propDefServerState;
                }

                /// <summary>
                /// Walks the children like BuildPropertyDefinitions and returns their ids in the
                /// same order. Entries that are not Definition throw here too.
                /// </summary>
                public long[] BuildPropertyDefinitionIds()
                {
                    long[] ids = new long[m_children.Count];
                    for (int i = 0; i < m_children.Count; i++)
                    {
                        File.Property.Definition child = m_children[i] as File.Property.Definition;
                        ids[i] = child.Id;
                    }
                    return ids;
                }

                /// <summary>
                /// Hands out the wrapped proxy itself, so changes made through it skip the wrapper
                /// and its child list.
                /// </summary>
                public PropGrp ServerState
                {
                    get { return m_serverState; }
                }

                public string ColumnName
                {
                    get { return m_serverState.SysName; }
                    set { m_serverState.SysName = value; }
                }

                public string DisplayName
                {
                    get { return m_serverState.DispName; }
                    set { m_serverState.DispName = value; }
                }

                public long Id
                {
                    get { return m_serverState.Id; }
                }

                public File.Property.Definition.StateEnum State
                {
                    // Any non-active flag maps to Voided; only InUse sets the flag to true.
                    get { return m_serverState.IsAct == false ? File.Property.Definition.StateEnum.Voided : File.Property.Definition.StateEnum.InUse; }
                    set { m_serverState.IsAct = (value == File.Property.Definition.StateEnum.InUse) ? true : false; }
                }

                public long UsageCount
                {
                    get { return m_usageCount; }
                    set { m_usageCount = value; }
                }

                /// <summary>
                /// The live list, not a copy; callers can change the children directly.
                /// </summary>
                public System.Collections.ArrayList Children
                {
                    get { return m_children; }
                }

                /// <summary>
                /// Duplicates are allowed, because ArrayList.Add does no checking.
                /// </summary>
                public void AddChild(File.Property.Definition propDef)
                {
                    m_children.Add(propDef);
                }

                /// <summary>
                /// ArrayList.Remove drops only the first entry that Definition.Equals matches, that
                /// is, the first with the same set id, property id and numeric id hash.
                /// </summary>
                public void RemoveChild(File.Property.Definition propDef)
                {
                    m_children.Remove(propDef);
                }

                public void RemoveAllChildren()
                {
                    m_children.Clear();
                    // Also clears the server array so no stale definitions stay on the group.
                    m_serverState.PropDefArray = null;
                }

                public bool IsNewGroup
                {
                    get { return m_serverState.Id == NEW_GROUP_ID; }
                }

                public bool IsDefaultGroup
                {
                    get { return m_serverState.Id == DEFAULT_GROUP_ID; }
                }

                public string DataType
                {
                    get { return m_dataType; }
                    set { m_dataType = value; }
                }
            }

            /// <summary>
            /// Wraps one proxy PropDef. Equality rests on the hash of set id, property id and
            /// numeric id, not on the object.
            /// </summary>
            public class Definition
            {
                public enum StateEnum
                {
                    Voided = 0x0,
                    InUse = 0x1,
                }
                private PropDef m_serverState = null;
                private string m_originalDisplayName = String.Empty;

                internal Definition(PropDef state)
                {
                    m_serverState = state;                
                    // Kept at construction so a renamed display name can still be compared with
                    // the one loaded from the server.
                    m_originalDisplayName = m_serverState.DispName;
                }

                /// <summary>
                /// Builds a fresh proxy PropDef for a locally made definition. OriginalDisplayName
                /// stays empty for these, since it is set only when wrapping server state.
                /// </summary>
                internal Definition(long id, string displayName, string columnName, string dataType, int dataLength, StateEnum state, object defaultValue)
                {
                    m_serverState = new PropDef();
                    m_serverState.Id = id;
                    // Empty property and set ids keep GetHashCode from calling methods on null.
                    m_serverState.PropId = String.Empty;
                    m_serverState.SetId = String.Empty;
                    m_serverState.DispName = displayName;
                    m_serverState.SysName = columnName;
                    m_serverState.Typ = dataType;
                    m_serverState.IsAct = (state == StateEnum.InUse) ? true : false;
                    m_serverState.DfltVal = defaultValue;
                }

                public PropDef ServerState
                {
                    get
                    {
                        return m_serverState;
                    }
                }

                public string ColumnName
                {
                    get { return m_serverState.SysName; }
                }

                public string DataType
                {
                    get { return m_serverState.Typ; }
                }

                public string DisplayName
                {
                    get { return m_serverState.DispName; }
                    set { m_serverState.DispName = value; }
                }
                public long Id
                {
                    get { return m_serverState.Id; }
                }

                public string PropertyIdentifier
                {
                    get { return m_serverState.PropId; }
                }

                public string PropertySetId
                {
                    get { return m_serverState.SetId; }
                }

                public object DefaultValue
                {
                    get { return m_serverState.DfltVal; }
                }

                public StateEnum State
                {
                    // Same mapping as Group.State: false reads as Voided, and true reads as InUse.
                    get { return m_serverState.IsAct == false ? StateEnum.Voided : StateEnum.InUse; }
                    set { m_serverState.IsAct = (value == StateEnum.InUse) ? true : false; }
                }

                public long UsageCount
                {
                    get { return m_serverState.UsageCount; }
                }

                public bool IsDefaultProperty
                {
                    // True only when the server marks the definition's source as System.
                    get { return m_serverState.Src == PropDefSrc.System; }
                }

                public string OriginalDisplayName
                {
                    get { return m_originalDisplayName; }
                }

                public object[] ValueList
                {
                    get { return m_serverState.ValArray; }
                    set { m_serverState.ValArray = value; }
                }

                public override bool Equals(object obj)
                {
                    // The runtime types must match exactly, so a subclass never equals a plain
                    // Definition.
                    if (obj == null || obj.GetType() != this.GetType())
                    {
                        return false;
                    }
                    return obj.GetHashCode() == this.GetHashCode();
                }

                public override int GetHashCode()
                {
                    // Equality uses the set id, property id and numeric id; hash collisions
                    // between different strings would count as equal. Example: set "A", property
                    // "x", id 5 gives "A:x:5".
                    string searchId = m_serverState.SetId.ToString() + ":" + m_serverState.PropId + ":" + m_serverState.Id;
                    return searchId.GetHashCode();
                }
            }
        }

        /// <summary>
        /// Mutable wrapper over a proxy SrchCond. Each setter writes straight into it, and the
        /// internal ServerState hands that same object to the search call.
        /// </summary>
        public class SearchCondition
        {
            public enum PropertySearchType
            {
                SingleProperty = 0,
                AllProperties = 1,
                AllPropertiesAndContent = 2,
            }

            private SrchCond m_serverState = null;

            public SearchCondition()
            {
                m_serverState = new SrchCond();
            }

            internal SrchCond ServerState
            {
                get { return m_serverState; }
            }

            public long PropertyDefinitionID
            {
                get { return m_serverState.PropDefId; }
                set { m_serverState.PropDefId = value; }
            }

            public string PropertyID
            {
                get { return m_serverState.PropId; }
                set { m_serverState.PropId = value; }
            }

            public string PropertySetID
            {
                get { return m_serverState.PropSetId; }
                set { m_serverState.PropSetId = value; }
            }

            /// <summary>
            /// Stored as given, with no range check.
            /// </summary>
            public long SearchOperator
            {
                get { return m_serverState.SrchOper; }
                set { m_serverState.SrchOper = value; }
            }

            public string SearchText
            {
                get { return m_serverState.SrchTxt; }
                set { m_serverState.SrchTxt = value; }
            }

            public string ValueType
            {
                get { return m_serverState.ValTyp; }
                set { m_serverState.ValTyp = value; }
            }

            public PropertySearchType PropSearchType
            {
                get 
                {
                    // Any server value other than the two named types reads as SingleProperty.
                    if (m_serverState.PropTyp == Connectivity.Proxies.Document.DocumentServiceProxy.PropertySearchType.AllProperties)
                        return PropertySearchType.AllProperties;
                    else if (m_serverState.PropTyp == Connectivity.Proxies.Document.DocumentServiceProxy.PropertySearchType.AllPropertiesAndContent)
                        return PropertySearchType.AllPropertiesAndContent;
                    return PropertySearchType.SingleProperty; 
                }
                // Any other value, including numbers the enum does not name, is stored as
                // SingleProperty.
                set
                {
                    if (value == PropertySearchType.AllProperties)
                    {
                        m_serverState.PropTyp = Connectivity.Proxies.Document.DocumentServiceProxy.PropertySearchType.AllProperties;
                    }
                    else if (value == PropertySearchType.AllPropertiesAndContent)
                    {
                        m_serverState.PropTyp = Connectivity.Proxies.Document.DocumentServiceProxy.PropertySearchType.AllPropertiesAndContent;
                    }
                    else
                    {
                        m_serverState.PropTyp = Connectivity.Proxies.Document.DocumentServiceProxy.PropertySearchType.SingleProperty;
                    }
                }
            }            
        }
    }
}
