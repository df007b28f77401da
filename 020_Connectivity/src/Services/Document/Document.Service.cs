/*
 * Wraps proxy objects from the security and document services in client-side classes and builds
 * the per-vault service objects. AccessPermission, Ace, Acl, FileNamingScheme and
 * FileNamingDescription each hold one proxy object, and their properties read and write its fields
 * directly. Nested wrappers reach their parent's arrays through the internal ServerState
 * properties. KnowledgeVaults sends each vault setting through DocumentServiceMethods with its
 * security context. Service builds the per-area service objects on one factory and security
 * context, then links Folders and FileVersions to the Files instance built after them.
 * DocumentRestriction holds a reason code and parameters and turns them into a localized message.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using Microsoft.Web.Services3;
using Connectivity.Services.Document;
using Connectivity.Proxies.Document;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
using SecurityServiceProxy = Connectivity.Proxies.Security.SecurityServiceProxy;
namespace Connectivity.Services.Document {
	public class AccessPermission {
		/// <summary>
		/// The proxy object is held by reference, so every property change goes straight into the
		/// same instance the server call will send.
		/// </summary>
		private SecurityServiceProxy.AccessPermis m_serverState;
		internal AccessPermission(SecurityServiceProxy.AccessPermis accessPermission): base() {
			m_serverState = accessPermission;
		}
		/// <summary>
		/// Starts from a new empty proxy object; being internal, only this assembly can create a
		/// blank permission.
		/// </summary>
		internal AccessPermission(): this(new SecurityServiceProxy.AccessPermis()) {
		}
		public long Id {
			get {
				return m_serverState.Id;
			}
			set {
				m_serverState.Id = value;
			}
		}
		public bool Value {
			get {
				return m_serverState.Val;
			}
			set {
				m_serverState.Val = value;
			}
		}
		/// <summary>
		/// Hands out the wrapped proxy object itself, which is how Ace.AccessPermissions puts
		/// permissions into the ACE's array.
		/// </summary>
		internal SecurityServiceProxy.AccessPermis ServerState {
			get {
				return m_serverState;
			}
		}
	}
	public class Ace {
		private SecurityServiceProxy.ACE m_serverState;
		internal Ace(SecurityServiceProxy.ACE ace): base() {
			m_serverState = ace;
		}
		public Ace(): this(new SecurityServiceProxy.ACE()) {
		}
		public long GroupUserId {
			get {
				return m_serverState.UserGrpId;
			}
			set {
				m_serverState.UserGrpId = value;
			}
		}
		/// <summary>
		/// The getter builds a new list on each call, so adding to or removing from it leaves the
		/// ACE unchanged until the list is assigned back. Editing an item's Id or Value does change
		/// the ACE, because each wrapper shares its proxy object. A null array gives an empty list.
		/// </summary>
		public ArrayList AccessPermissions {
			get {
				ArrayList accessPermissions = new ArrayList();
				if (m_serverState.PermisArray != null) {
					for (int i = 0; i < m_serverState.PermisArray.Length; i++) {
						accessPermissions.Add(new AccessPermission(m_serverState.PermisArray[i]));
					}
				}
				return accessPermissions;
			}
			// Replaces the whole array with one sized to the list. Every item must be an
			// AccessPermission, or the cast throws.
			set {
				m_serverState.PermisArray = new SecurityServiceProxy.AccessPermis[value.Count];
				for (int i = 0; i < value.Count; i++) {
					m_serverState.PermisArray[i] = ((AccessPermission) value[i]).ServerState;
				}
			}
		}
		internal SecurityServiceProxy.ACE ServerState {
			get {
				return m_serverState;
			}
		}
	}
	public class Acl {
		private SecurityServiceProxy.ACL m_serverState;
		private void ResetServerState(SecurityServiceProxy.ACL acl) {
			m_serverState = acl;
		}
		/// <summary>
		/// Holds the entity id given to whichever constructor ran.
		/// </summary>
		private long m_entityId = -1;
		internal Acl(long entid, SecurityServiceProxy.ACL acl): base() {
			m_entityId = entid;
			// A null ACL is replaced by an empty one, so Id and Aces always have an object to
			// read.
			if (acl == null) {
				ResetServerState(new SecurityServiceProxy.ACL());
			}
			else {
				ResetServerState(acl);
			}
		}
		/// <summary>
		/// For an ACL not yet fetched from the server; it starts empty, and Id is whatever a new
		/// proxy ACL holds.
		/// </summary>
		public Acl(long entid): this(entid, null) {
		}
		public long Id {
			get {
				return m_serverState.Id;
			}
		}
		/// <summary>
		/// Uses the same list pattern as Ace.AccessPermissions. Add, remove or reorder entries by
		/// assigning a list back through the setter.
		/// </summary>
		public ArrayList Aces {
			get {
				ArrayList aces = new ArrayList();
				if (m_serverState.ACEArray != null) {
					for (int i = 0; i < m_serverState.ACEArray.Length; i++) {
						aces.Add(new Ace(m_serverState.ACEArray[i]));
					}
				}
				return aces;
			}
			set {
				m_serverState.ACEArray = new SecurityServiceProxy.ACE[value.Count];
				for (int i = 0; i < value.Count; i++) {
					m_serverState.ACEArray[i] = ((Ace) value[i]).ServerState;
				}
			}
		}
		internal SecurityServiceProxy.ACL ServerState {
			get {
				return m_serverState;
			}
		}
		/// <summary>
		/// Swaps in the ACL returned by the server. Ace wrappers taken from Aces before the swap
		/// still point at the old ACE objects.
		/// </summary>
		internal void UpdateAcl(SecurityServiceProxy.ACL acl) {
			ResetServerState(acl);
		}
	}
	/// <summary>
	/// Orders schemes by Name, which makes lists of them sortable with ArrayList.Sort.
	/// </summary>
	public class FileNamingScheme: IComparable {
		private DocumentServiceProxy.FileNmngSchm m_serverState;
		public FileNamingScheme() {
			m_serverState = new DocumentServiceProxy.FileNmngSchm();
		}
		public FileNamingScheme(DocumentServiceProxy.FileNmngSchm serverState) {
			m_serverState = serverState;
		}
		public long Id {
			get {
				return m_serverState.Id;
			}
			set {
				m_serverState.Id = value;
			}
		}
		public string Name {
			get {
				return m_serverState.Name;
			}
			set {
				m_serverState.Name = value;
			}
		}
		public string Description {
			get {
				return m_serverState.Descr;
			}
			set {
				m_serverState.Descr = value;
			}
		}
		public string Prefix {
			get {
				return m_serverState.Prefix;
			}
			set {
				m_serverState.Prefix = value;
			}
		}
		public string Suffix {
			get {
				return m_serverState.Suffix;
			}
			set {
				m_serverState.Suffix = value;
			}
		}
		public long StartNumber {
			get {
				return m_serverState.StartNum;
			}
			set {
				m_serverState.StartNum = value;
			}
		}
		public int FieldLength {
			get {
				return m_serverState.FieldLen;
			}
			set {
				m_serverState.FieldLen = value;
			}
		}
		public bool IsDefault {
			get {
				return m_serverState.IsDflt;
			}
			set {
				m_serverState.IsDflt = value;
			}
		}
		/// <summary>
		/// Returns Name, so a list or combo box bound to schemes shows their names.
		/// </summary>
		public override string ToString() {
			return Name;
		}
		/// <summary>
		/// Compares by name with string.CompareTo. For example, "Alpha" against "Beta" gives a
		/// negative result. Any other argument, including null, throws ArgumentException.
		/// </summary>
		public int CompareTo(object obj) {
			if (obj is FileNamingScheme) {
				return Name.CompareTo(((FileNamingScheme) obj).Name);
			}
			throw new ArgumentException("object is not a FileNamingScheme");
		}
		/// <summary>
		/// Copies all eight properties into a fresh proxy object, so edits to the copy never reach
		/// the original's proxy.
		/// </summary>
		public object Clone() {
			FileNamingScheme copy = new FileNamingScheme(new DocumentServiceProxy.FileNmngSchm());
			copy.Name = Name;
			copy.Id = Id;
			copy.Description = Description;
			copy.IsDefault = IsDefault;
			copy.FieldLength = FieldLength;
			copy.Prefix = Prefix;
			copy.Suffix = Suffix;
			copy.StartNumber = StartNumber;
			return copy;
		}
		/// <summary>
		/// Builds a detached proxy with the same eight fields. The server can then receive the
		/// values without sharing the wrapped instance.
		/// </summary>
		public DocumentServiceProxy.FileNmngSchm ToProxyClass() {
			DocumentServiceProxy.FileNmngSchm proxyClass = new DocumentServiceProxy.FileNmngSchm();
			proxyClass.Id = Id;
			proxyClass.Name = Name;
			proxyClass.Descr = Description;
			proxyClass.Prefix = Prefix;
			proxyClass.Suffix = Suffix;
			proxyClass.StartNum = StartNumber;
			proxyClass.FieldLen = FieldLength;
			proxyClass.IsDflt = IsDefault;
			return proxyClass;
		}
	}
	/// <summary>
	/// Each method makes one DocumentServiceMethods call with the SecurityContext from Server.Base
	/// and stores nothing here, so each getter reads the current server value.
	/// </summary>
	public sealed class KnowledgeVaults: Server.Base {
		internal KnowledgeVaults(SecurityContext securityContext): base(securityContext) {
		}
		public bool GetUniqueFileNameRequired() {
			return DocumentServiceMethods.GetUniqueFileNameRequired(this.SecurityContext);
		}
		public void SetUniqueFileNameRequired(bool required) {
			DocumentServiceMethods.SetUniqueFileNameRequired(this.SecurityContext, required);
		}
		public bool GetTrackFileStatus() {
			return DocumentServiceMethods.GetTrackFileStatus(this.SecurityContext);
		}
		public void SetTrackFileStatus(bool trackFileStatus) {
			DocumentServiceMethods.SetTrackFileStatus(this.SecurityContext, trackFileStatus);
		}
		public string GetFilterConfigXML() {
			return DocumentServiceMethods.GetFilterConfigXml(this.SecurityContext);
		}
		public bool GetEnableDWFAttachment() {
			return DocumentServiceMethods.GetEnableDWFAttachment(this.SecurityContext);
		}
		public void SetEnableDWFAttachment(bool enabled) {
			DocumentServiceMethods.SetEnableDWFAttachment(this.SecurityContext, enabled);
		}
		public string GetDWFPublishFolderLocation() {
			return DocumentServiceMethods.GetDWFPublishFolderLocation(this.SecurityContext);
		}
		public void SetDWFPublishFolderLocation(string location) {
			DocumentServiceMethods.SetDWFPublishFolderLocation(this.SecurityContext, location);
		}
		/// <summary>
		/// Maps to the setting that keeps the folder hierarchy when publishing; true means the
		/// hierarchy is preserved.
		/// </summary>
		public bool GetDWFPublishFolderStructure() {
			return DocumentServiceMethods.GetDWFPublishPreserveFolderHierarchy(this.SecurityContext);
		}
		public void SetDWFPublishFolderStructure(bool preserve) {
			DocumentServiceMethods.SetDWFPublishPreserveFolderHierarchy(this.SecurityContext, preserve);
		}
		public bool GetEnforceWorkingFolder() {
			return DocumentServiceMethods.GetEnforceWorkingFolder(this.SecurityContext);
		}
		public void SetEnforceWorkingFolder(bool enforce) {
			DocumentServiceMethods.SetEnforceWorkingFolder(this.SecurityContext, enforce);
		}
		public string GetRequiredWorkingFolderLocation() {
			return DocumentServiceMethods.GetRequiredWorkingFolderLocation(this.SecurityContext);
		}
		public void SetRequiredWorkingFolderLocation(string location) {
			DocumentServiceMethods.SetRequiredWorkingFolderLocation(this.SecurityContext, location);
		}
	}
}
namespace Connectivity.Services.Document {
	/// <summary>
	/// Each constructor fills exactly one of the three fields and leaves the other two null. Code
	/// receiving a ServerState must check which field is set.
	/// </summary>
	public sealed class ServerState {
		internal DocumentServiceProxy.Folder Folder;
		internal DocumentServiceProxy.File File;
		internal DocumentServiceProxy.FileDelRestricEx FilePurgeRestric;
		internal ServerState(DocumentServiceProxy.Folder folder) {
			this.Folder = folder;
		}
		internal ServerState(DocumentServiceProxy.File file) {
			this.File = file;
		}
		internal ServerState(DocumentServiceProxy.FileDelRestricEx filePurgeRestric) {
			this.FilePurgeRestric = filePurgeRestric;
		}
	}
	///  <summary>
	///  The Factory class is responsible for creating objects. Various other classes that we define require an iface 
	///  argument and the iface is supposed to be instantiated using objects of this type.
	///  
	///  This class can be subclassed if you want to create a factory with specializations; for example a factory that 
	///  creates File objects containing a Preview (a screenshot) or subclasses of File.
	///  </summary>
	public class Factory: Folder.IFactory, File.IFactory, FileVersion.IFactory {
		/// <summary>
		/// Each Create is an explicit interface implementation, reachable only through the
		/// interface. The three factory properties return this instance typed as each interface.
		/// </summary>
		public Factory() {
		}
		Folder Folder.IFactory.Create(ServerState serverState, Folders folderService) {
			return new Folder(serverState, folderService);
		}
		public Folder.IFactory FolderFactory {
			get {
				return this;
			}
		}
		File File.IFactory.Create(ServerState serverState, Files fileServices) {
			return new File(serverState, fileServices);
		}
		public File.IFactory FileFactory {
			get {
				return this;
			}
		}
		FileVersion FileVersion.IFactory.Create(ServerState serverState, Files fileServices) {
			return new FileVersion(serverState, fileServices);
		}
		public FileVersion.IFactory FileVersionFactory {
			get {
				return this;
			}
		}
	}
	/// <summary>
	/// Holds a scheme id, a value and a number for one generated file name.
	/// </summary>
	public class FileNamingDescription {
		private DocumentServiceProxy.FileNmngDescr m_serverState;
		public FileNamingDescription() {
			m_serverState = new DocumentServiceProxy.FileNmngDescr();
		}
		public FileNamingDescription(DocumentServiceProxy.FileNmngDescr serverState) {
			m_serverState = serverState;
		}
		public long SchemeId {
			get {
				return m_serverState.SchemeId;
			}
			set {
				m_serverState.SchemeId = value;
			}
		}
		public string Value {
			get {
				return m_serverState.Val;
			}
			set {
				m_serverState.Val = value;
			}
		}
		public long Number {
			get {
				return m_serverState.Num;
			}
			set {
				m_serverState.Num = value;
			}
		}
		/// <summary>
		/// Returns Value, which may be null on a new instance.
		/// </summary>
		public override string ToString() {
			return Value;
		}
		/// <summary>
		/// Builds a detached proxy copy with SchemeId, Value and Number.
		/// </summary>
		public DocumentServiceProxy.FileNmngDescr ToProxyClass() {
			DocumentServiceProxy.FileNmngDescr proxyClass = new DocumentServiceProxy.FileNmngDescr();
			proxyClass.SchemeId = SchemeId;
			proxyClass.Val = Value;
			proxyClass.Num = Number;
			return proxyClass;
		}
	}
	///  <summary>
	///  A service instance can be thought of as a vault.
	///  </summary>
	public sealed class Service<PURGERESTRICTION> where PURGERESTRICTION: Purge.Restriction, new() {
		public Acls AclServices;
		public PurgeServer<PURGERESTRICTION> PurgeServices;
		public Labels LabelServices;
		public KnowledgeVaults KnowledgeVaultServices;
		public Files FileServices;
		public FileVersions FileVersionServices;
		public Folders FolderServices;
		/// <summary>
		/// The order matters. FileVersions and Folders are built with null file services because
		/// Files needs both in its own constructor. Once Files exists, it is assigned back into
		/// each. Purge and label services take FileServices, so they come last.
		/// </summary>
		public Service(Factory factory, SecurityContext securityContext) {
			AclServices = new Acls(securityContext);
			KnowledgeVaultServices = new KnowledgeVaults(securityContext);
			FileVersionServices = new FileVersions(factory, securityContext, null);
			FolderServices = new Folders(factory, securityContext, null);
			FileServices = new Files(factory, securityContext, FolderServices, FileVersionServices);
			FolderServices.FileServices = FileServices;
			FileVersionServices.FileServices = FileServices;
			PurgeServices = new PurgeServer<PURGERESTRICTION>(securityContext, FileServices);
			LabelServices = new Labels(factory, securityContext, FileServices);
		}
		/// <summary>
		/// Uses a plain Factory, which creates ordinary Folder, File and FileVersion objects.
		/// </summary>
		public Service(SecurityContext securityContext): this(new Factory(), securityContext) {
		}
		/// <summary>
		/// Write-only. It gives the same handler to five services; the ACL and knowledge-vault
		/// services are not given it.
		/// </summary>
		public EventHandler BeginCall {
			set {
				FileVersionServices.BeginCall = value;
				FolderServices.BeginCall = value;
				FileServices.BeginCall = value;
				PurgeServices.BeginCall = value;
				LabelServices.BeginCall = value;
			}
		}
	}
}
namespace Connectivity.Services.Document {
	public class DocumentRestriction {
		private DocumentServiceProxy.DocRestric m_serverState;
		/// <summary>
		/// Code and parameters are copied from the server state when the restriction is built.
		/// Assigning ServerState later does not change Code, Params or Message.
		/// </summary>
		private DocumentRestriction.Reason m_overrideCode;
		private object[] m_overrideParams;
		private string m_fileName = string.Empty;
		internal DocumentRestriction(string fileName, DocumentServiceProxy.DocRestric state): base() {
			m_serverState = state;
			// Any server integer casts, even one with no named member. For example, 18 gives a
			// Reason whose ToString is "18".
			m_overrideCode = (DocumentRestriction.Reason) m_serverState.Code;
			m_overrideParams = m_serverState.Params;
			m_fileName = fileName;
		}
		/// <summary>
		/// Leaves the code at its default (FileDependantParents), Params and ServerState null, and
		/// FileName empty.
		/// </summary>
		protected DocumentRestriction(): base() {
		}
		/// <summary>
		/// No server state is involved, so Params stays null and Message returns the resource
		/// string unformatted.
		/// </summary>
		public DocumentRestriction(string fileName, DocumentRestriction.Reason code): base() {
			m_overrideCode = code;
			m_fileName = fileName;
		}
		public DocumentRestriction.Reason Code {
			get {
				return m_overrideCode;
			}
		}
		public object[] Params {
			get {
				return m_overrideParams;
			}
		}
		public string FileName {
			get {
				return m_fileName;
			}
		}
		internal DocumentServiceProxy.DocRestric ServerState {
			get {
				return m_serverState;
			}
			set {
				m_serverState = value;
			}
		}
		/// <summary>
		/// Builds the resource key from the numeric code; FileCheckedOut gives
		/// "documentRestriction_1". When parameters exist, string.Format fills the string's
		/// placeholders with them in order.
		/// </summary>
		public string Message {
			get {
				int code = (int) m_overrideCode;
				string key = "documentRestriction_" + code;
				if (m_overrideParams != null) {
					return string.Format(Connectivity.Proxies.Document.ResourceUtil.GetString(key), m_overrideParams);
				}
				else {
					return Connectivity.Proxies.Document.ResourceUtil.GetString(key);
				}
			}
		}
		/// <summary>
		/// The numbers are fixed because server codes are cast straight to this enum. Codes 0 to 17
		/// and 5000 to 5003 are the named ones.
		/// </summary>
		public enum Reason: int {
			FileDependantParents = 0,
			FileCheckedOut = 1,
			FileOldVersion = 2,
			FileLinkedToItem = 3,
			FileAttachedToItem = 4,
			FileParentSameName = 5,
			FolderIsRoot = 6,
			BadFolderId = 7,
			MoveFolderExists = 8,
			MoveFolderDescendentCheckedOut = 9,
			MoveFolderChildRootInvalid = 10,
			MoveFolderLibraryRelationshipInvalid = 11,
			MoveFolderConcurrent = 12,
			FileStatusTrackingDisabled = 13,
			FileStatusChildNotUpToDate = 14,
			MoveFolderDestinationIsDescendant = 15,
			MoveFolderDestinationIsSelf = 16,
			MoveFolderFolderFileNameCollision = 17,
			FolderIsAMemberFolder = 5000,
			FileIsCloaked = 5001,
			FileIsCheckedOut = 5002,
			FileIsLocked = 5003,
		}
	}
}
