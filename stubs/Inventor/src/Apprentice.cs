// Stands in for the 3D CAD host's Apprentice server: documents read from model files, their references, property sets and saving.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Inventor
{
    public enum MultiUserModeEnum
    {
        kSingleUserMode = 73729,
        kSharedContentMode = 73730,
        kVaultMode = 73731,
    }

    public enum ReferencedFileTypeEnum
    {
        kDocumentFileType = 79361,
        kForeignFileType = 79362,
        kOLEFileType = 79363,
        kUnknownFileType = 79364,
    }

    public partial class SoftwareVersion
    {
        internal SoftwareVersion(int major, int minor, int servicePack)
            : this(major, minor)
        {
            ServicePack = servicePack;
        }

        public int ServicePack { get; private set; }
    }

    public interface ApprenticeServerComponent
    {
        FileLocations FileLocations { get; }
        MultiUserModeEnum MultiUserMode { get; set; }
    }

    /// <summary>
    /// The server that opens model files without the full host. It holds one open document at a
    /// time; Close() closes it. Settings (FileLocations) are shared by every server.
    /// </summary>
    public partial class ApprenticeServerComponentClass : ApprenticeServerComponent
    {
        private readonly FileLocations m_fileLocations = new FileLocations();
        private readonly FileManager m_fileManager = new FileManager();
        private ApprenticeServerDocument m_document;

        public ApprenticeServerComponentClass()
        {
            MultiUserMode = MultiUserModeEnum.kSingleUserMode;
        }

        public FileLocations FileLocations { get { return m_fileLocations; } }
        public FileManager FileManager { get { return m_fileManager; } }
        public FileSaveAs FileSaveAs { get { return new FileSaveAs(); } }
        public MultiUserModeEnum MultiUserMode { get; set; }

        public SoftwareVersion SoftwareVersion
        {
            // Always release 12.0 with service pack 0 in this stub, whereas the real server
            // reports the installed release.
            get { return new SoftwareVersion(12, 0, 0); }
        }

        /// <summary>Opens the file (throws when it is missing or of an unknown kind).</summary>
        public ApprenticeServerDocument Open(string FullDocumentName)
        {
            ApprenticeServerDocument doc = ApprenticeServerDocument.Load(Path.GetFullPath(FullDocumentName));
            // This replaces the remembered document without closing it, so Close() marks only the
            // last one opened as closed; the real server's Close() closes every document it has
            // open.
            m_document = doc;
            return doc;
        }

        /// <summary>Closes the open document.</summary>
        public void Close()
        {
            if (m_document != null)
                m_document.Close();
            m_document = null;
        }
    }

    public partial class FileManager
    {
        /// <summary>A .dwg that the host wrote: its model description says so (Host="Inventor").</summary>
        public bool IsInventorDWG(string FullFileName)
        {
            if (!string.Equals(Path.GetExtension(FullFileName), ".dwg", StringComparison.OrdinalIgnoreCase) || !System.IO.File.Exists(FullFileName))
                return false;
            XmlElement root = ApprenticeServerDocument.ReadModel(FullFileName);
            return root != null && root.GetAttribute("Host") == "Inventor";
        }
    }

    /// <summary>Documents queued to be saved, each under a file name.</summary>
    public partial class FileSaveAs
    {
        private readonly List<KeyValuePair<ApprenticeServerDocument, string>> m_list = new List<KeyValuePair<ApprenticeServerDocument, string>>();

        public void AddFileToSave(ApprenticeServerDocument Document, string FullFileName)
        {
            m_list.Add(new KeyValuePair<ApprenticeServerDocument, string>(Document, FullFileName));
        }

        public void ExecuteSave()
        {
            foreach (KeyValuePair<ApprenticeServerDocument, string> item in m_list)
                item.Key.Save(Path.GetFullPath(item.Value));
            m_list.Clear();
        }
    }

    /// <summary>
    /// A document opened by the Apprentice server. A model file that holds XML describes the model:
    /// root attributes RevisionId, SavedMajor, SavedServicePack; elements Reference (Path, Type =
    /// "Database" for a database reference), OleReference (Path), Sheet (Name, Width, Height in cm,
    /// Orientation), Member (Name) of a factory, MemberOf (a factory member), Redirections (text).
    /// Property sets are kept beside the file in "&lt;file&gt;.props".
    /// </summary>
    public partial class ApprenticeServerDocument
    {
        internal XmlDocument m_xml;
        private bool m_closed;

        internal ApprenticeServerDocument()
        {
        }

        internal static XmlElement ReadModel(string fullFileName)
        {
            using (StreamReader reader = new StreamReader(fullFileName))
            {
                if (reader.Peek() != '<')
                    return null;
                XmlDocument xml = new XmlDocument();
                xml.Load(reader);
                return xml.DocumentElement;
            }
        }

        internal static ApprenticeServerDocument Load(string fullFileName)
        {
            if (!System.IO.File.Exists(fullFileName))
                throw new FileNotFoundException("File not found: " + fullFileName, fullFileName);
            DocumentTypeEnum type;
            switch (Path.GetExtension(fullFileName).ToLowerInvariant())
            {
                case ".ipt": type = DocumentTypeEnum.kPartDocumentObject; break;
                case ".iam": type = DocumentTypeEnum.kAssemblyDocumentObject; break;
                case ".idw":
                case ".dwg": type = DocumentTypeEnum.kDrawingDocumentObject; break;
                case ".ipn": type = DocumentTypeEnum.kPresentationDocumentObject; break;
                case ".ide": type = DocumentTypeEnum.kDesignElementDocumentObject; break;
                default: throw new ArgumentException("Unknown document type: " + fullFileName);
            }
            XmlElement root = ReadModel(fullFileName);
            ApprenticeServerDocument doc = type == DocumentTypeEnum.kDrawingDocumentObject
                ? new ApprenticeServerDrawingDocument() : new ApprenticeServerDocument();
            doc.DocumentType = type;
            doc.FullFileName = fullFileName;
            if (root != null)
                doc.m_xml = root.OwnerDocument;
            else
            {
                doc.m_xml = new XmlDocument();
                doc.m_xml.AppendChild(doc.m_xml.CreateElement("Model"));
            }
            doc.Read(doc.m_xml.DocumentElement);
            bool described = System.IO.File.Exists(fullFileName + ".props");
            doc.PropertySets = PropertySets.Load(fullFileName + ".props");
            // A new document's part number is its name.
            if (!described)
                doc.PropertySets["{32853F0F-3444-11D1-9E93-0060B03C1CA6}"].Add(doc.DisplayName, "Part Number", 5);
            return doc;
        }

        private void Read(XmlElement root)
        {
            DatabaseRevisionId = root.GetAttribute("RevisionId");
            // A model file with no RevisionId gets a new random id on each open in this stub, so
            // two opens of the same file disagree, whereas a real document keeps its id in the
            // file.
            if (DatabaseRevisionId.Length == 0)
                DatabaseRevisionId = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
            int major, servicePack;
            if (!int.TryParse(root.GetAttribute("SavedMajor"), out major))
                major = 12;
            int.TryParse(root.GetAttribute("SavedServicePack"), out servicePack);
            SoftwareVersionSaved = new SoftwareVersion(major, 0, servicePack);
            List<FileDescriptor> refs = new List<FileDescriptor>();
            foreach (XmlElement e in root.GetElementsByTagName("Reference"))
                refs.Add(new FileDescriptor(e));
            File = new ApprenticeFile(this, new ReferencedFileDescriptors(refs));
            List<ReferencedOLEFileDescriptor> oles = new List<ReferencedOLEFileDescriptor>();
            foreach (XmlElement e in root.GetElementsByTagName("OleReference"))
                oles.Add(new ReferencedOLEFileDescriptor(e.GetAttribute("Path")));
            ReferencedOLEFileDescriptors = new ReferencedOLEFileDescriptors(oles);
            bool member = root.GetElementsByTagName("MemberOf").Count > 0;
            if (DocumentType == DocumentTypeEnum.kPartDocumentObject)
                ComponentDefinition = new PartComponentDefinition(Document.Names(root, "Member"), Document.DefaultMember(root)) { m_memberElement = MemberElement(root) };
            else if (DocumentType == DocumentTypeEnum.kAssemblyDocumentObject)
                ComponentDefinition = new AssemblyComponentDefinition(Document.Names(root, "Member"), Document.DefaultMember(root), null) { m_memberElement = MemberElement(root) };
            XmlElement redirections = root["Redirections"];
            m_redirectionInfo = redirections == null ? string.Empty : redirections.InnerText;
            ApplyRedirections();
        }

        /// <summary>
        /// The references the redirection info moves (each Redirection's Index is the reference's
        /// position, its NewLoc FullPath the reference's new file) are read from their new files.
        /// </summary>
        private void ApplyRedirections()
        {
            if (m_redirectionInfo.Length == 0)
                return;
            XmlDocument xml = new XmlDocument();
            xml.LoadXml(m_redirectionInfo);
            foreach (XmlElement e in xml.DocumentElement.SelectNodes("DocumentRedirections/Redirection|DatabaseRedirections/Redirection"))
            {
                int index;
                XmlElement newLoc = e["NewLoc"];
                if (int.TryParse(e.GetAttribute("Index"), out index) && newLoc != null && index >= 0 && index < File.ReferencedFileDescriptors.Count)
                    File.ReferencedFileDescriptors.Item(index + 1).FullFileName = newLoc.GetAttribute("FullPath");
            }
        }

        private static XmlElement MemberElement(XmlElement root)
        {
            XmlNodeList list = root.GetElementsByTagName("MemberOf");
            return list.Count > 0 ? (XmlElement)list[0] : null;
        }

        internal void Save(string fullFileName)
        {
            CheckOpen();
            XmlElement root = m_xml.DocumentElement;
            root.SetAttribute("RevisionId", DatabaseRevisionId);
            int i = 0;
            foreach (XmlElement e in root.GetElementsByTagName("Reference"))
                e.SetAttribute("Path", File.ReferencedFileDescriptors.Item(++i).FullFileName);
            XmlElement redirections = root["Redirections"];
            if (m_redirectionInfo.Length > 0)
            {
                if (redirections == null)
                    redirections = (XmlElement)root.AppendChild(m_xml.CreateElement("Redirections"));
                redirections.InnerText = m_redirectionInfo;
            }
            else if (redirections != null)
                root.RemoveChild(redirections);
            bool described = root.HasChildNodes || root.HasAttributes && ReadModel(FullFileName) != null;
            if (described || !System.IO.File.Exists(FullFileName))
                m_xml.Save(fullFileName);
            else if (!string.Equals(fullFileName, FullFileName, StringComparison.OrdinalIgnoreCase))
                System.IO.File.Copy(FullFileName, fullFileName, true);
            PropertySets.Save(fullFileName + ".props");
            FullFileName = fullFileName;
        }

        private void CheckOpen()
        {
            if (m_closed)
                throw new InvalidOperationException("The document is closed.");
        }

        public string FullFileName { get; private set; }
        public string DisplayName { get { return Path.GetFileNameWithoutExtension(FullFileName); } }
        public DocumentTypeEnum DocumentType { get; private set; }
        public string DatabaseRevisionId { get; private set; }
        public SoftwareVersion SoftwareVersionSaved { get; private set; }

        /// <summary>A file last saved by a release before 12 must be migrated first.</summary>
        public bool NeedsMigrating { get { return SoftwareVersionSaved.Major < 12; } }

        public ApprenticeFile File { get; private set; }
        public object ComponentDefinition { get; private set; }
        public PropertySets PropertySets { get; private set; }
        public ReferencedOLEFileDescriptors ReferencedOLEFileDescriptors { get; private set; }

        public ReferencedFileDescriptors ReferencedFileDescriptors
        {
            get { return File.ReferencedFileDescriptors; }
        }

        public ApprenticeServerDocuments AllReferencedFiles
        {
            get
            {
                // Holds only the direct references, as path strings, whereas the real property
                // holds every file referenced at any depth, as documents.
                CheckOpen();
                List<string> paths = new List<string>();
                foreach (FileDescriptor d in File.ReferencedFileDescriptors)
                    paths.Add(d.FullFileName);
                return new ApprenticeServerDocuments(paths);
            }
        }

        private string m_redirectionInfo = string.Empty;

        /// <summary>Setting it writes it into the model file at once, where the next open reads the references through it.</summary>
        public string RedirectionInfo
        {
            get { CheckOpen(); return m_redirectionInfo; }
            set
            {
                CheckOpen();
                m_redirectionInfo = value ?? string.Empty;
                XmlElement root = m_xml.DocumentElement;
                XmlElement redirections = root["Redirections"];
                if (redirections == null)
                    redirections = (XmlElement)root.AppendChild(m_xml.CreateElement("Redirections"));
                redirections.InnerText = m_redirectionInfo;
                m_xml.Save(FullFileName);
            }
        }

        /// <summary>
        /// The references: library paths (none), their redirection indices (their positions),
        /// revision ids and current paths; OLE links are left out when skipOLELinks is set.
        /// </summary>
        public void _GetReferenceInfo(out string LibPath, out string LibraryPath, out object Indices,
            out object RevisionIds, out object CurrentPaths, bool SkipOLELinks)
        {
            CheckOpen();
            List<int> indices = new List<int>();
            List<string> revisions = new List<string>();
            List<string> paths = new List<string>();
            int i = 0;
            foreach (FileDescriptor d in File.ReferencedFileDescriptors)
            {
                indices.Add(i++);
                revisions.Add(d.RevisionId);
                paths.Add(d.FullFileName);
            }
            if (!SkipOLELinks)
                for (int j = 1; j <= ReferencedOLEFileDescriptors.Count; j++)
                {
                    indices.Add(j - 1);
                    revisions.Add(string.Empty);
                    paths.Add(ReferencedOLEFileDescriptors[j].FullFileName);
                }
            LibPath = string.Empty;
            LibraryPath = string.Empty;
            Indices = indices.ToArray();
            RevisionIds = revisions.ToArray();
            CurrentPaths = paths.ToArray();
        }

        public void Close()
        {
            m_closed = true;
        }
    }

    /// <summary>The documents a document references (paths only; nothing is opened).</summary>
    public partial class ApprenticeServerDocuments : IEnumerable
    {
        private readonly List<string> m_paths;

        internal ApprenticeServerDocuments(List<string> paths)
        {
            m_paths = paths;
        }

        public int Count { get { return m_paths.Count; } }

        public IEnumerator GetEnumerator()
        {
            return m_paths.GetEnumerator();
        }
    }

    /// <summary>The file behind a document.</summary>
    public partial class ApprenticeFile
    {
        private readonly ApprenticeServerDocument m_document;

        internal ApprenticeFile(ApprenticeServerDocument document, ReferencedFileDescriptors references)
        {
            m_document = document;
            ReferencedFileDescriptors = references;
        }

        public string FullFileName { get { return m_document.FullFileName; } }
        public ReferencedFileDescriptors ReferencedFileDescriptors { get; private set; }
    }

    /// <summary>A reference of a file (releases after 10).</summary>
    public partial class FileDescriptor
    {
        internal FileDescriptor(XmlElement e)
        {
            FullFileName = e.GetAttribute("Path");
            RevisionId = e.GetAttribute("RevisionId");
            ReferencedFileType = e.GetAttribute("Type") == "Database"
                ? ReferencedFileTypeEnum.kForeignFileType : ReferencedFileTypeEnum.kDocumentFileType;
        }

        public string FullFileName { get; internal set; }
        internal string RevisionId { get; private set; }
        public ReferencedFileTypeEnum ReferencedFileType { get; private set; }
    }

    /// <summary>A reference of a document (releases up to 10).</summary>
    public partial class ReferencedFileDescriptor
    {
        public string FullFileName { get; internal set; }
        public DocumentTypeEnum DocumentType { get; internal set; }
    }

    /// <summary>1-based.</summary>
    public partial class ReferencedFileDescriptors : IEnumerable
    {
        private readonly List<FileDescriptor> m_list;

        internal ReferencedFileDescriptors(List<FileDescriptor> list)
        {
            m_list = list;
        }

        public int Count { get { return m_list.Count; } }

        public FileDescriptor Item(int index)
        {
            return m_list[index - 1];
        }

        public IEnumerator GetEnumerator()
        {
            return new List<FileDescriptor>(m_list).GetEnumerator();
        }
    }

    public partial class ReferencedOLEFileDescriptor
    {
        internal ReferencedOLEFileDescriptor(string fullFileName)
        {
            FullFileName = fullFileName;
        }

        public string FullFileName { get; private set; }
    }

    /// <summary>1-based.</summary>
    public partial class ReferencedOLEFileDescriptors
    {
        private readonly List<ReferencedOLEFileDescriptor> m_list;

        internal ReferencedOLEFileDescriptors(List<ReferencedOLEFileDescriptor> list)
        {
            m_list = list;
        }

        public int Count { get { return m_list.Count; } }

        public ReferencedOLEFileDescriptor this[int index]
        {
            get { return m_list[index - 1]; }
        }
    }

    /// <summary>A document's property sets, by their braced set id; the indexer throws for a missing set.</summary>
    public partial class PropertySets : IEnumerable
    {
        // The standard sets every document has: summary, document summary, design tracking, user defined.
        private static readonly string[] s_standard =
        {
            "{F29F85E0-4FF9-1068-AB91-08002B27B3D9}", "{D5CDD502-2E9C-101B-9397-08002B2CF9AE}",
            "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}",
        };

        private readonly List<PropertySet> m_list = new List<PropertySet>();
        private string m_path;

        internal static PropertySets Load(string path)
        {
            PropertySets sets = new PropertySets();
            sets.m_path = path;
            if (System.IO.File.Exists(path))
            {
                XmlDocument xml = new XmlDocument();
                xml.Load(path);
                foreach (XmlElement e in xml.DocumentElement.GetElementsByTagName("PropertySet"))
                {
                    PropertySet set = new PropertySet(e.GetAttribute("Id"));
                    foreach (XmlElement p in e.GetElementsByTagName("Property"))
                        set.Add(p.GetAttribute("Value"), p.GetAttribute("Name"), long.Parse(p.GetAttribute("Id")));
                    sets.m_list.Add(set);
                }
            }
            foreach (string id in s_standard)
                if (sets.Find(id) == null)
                    sets.m_list.Add(new PropertySet(id));
            return sets;
        }

        private PropertySet Find(string id)
        {
            return m_list.Find(s => string.Equals(s.InternalName, id, StringComparison.OrdinalIgnoreCase));
        }

        public PropertySet this[string Index]
        {
            get
            {
                PropertySet set = Find(Index);
                if (set == null)
                    throw new ArgumentException("No property set " + Index);
                return set;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new List<PropertySet>(m_list).GetEnumerator();
        }

        /// <summary>Writes the property values to the file beside the document.</summary>
        public void FlushToFile()
        {
            Save(m_path);
        }

        internal void Save(string path)
        {
            XmlDocument xml = new XmlDocument();
            XmlElement root = (XmlElement)xml.AppendChild(xml.CreateElement("PropertySets"));
            foreach (PropertySet set in m_list)
            {
                XmlElement e = (XmlElement)root.AppendChild(xml.CreateElement("PropertySet"));
                e.SetAttribute("Id", set.InternalName);
                foreach (Property p in set)
                {
                    XmlElement pe = (XmlElement)e.AppendChild(xml.CreateElement("Property"));
                    pe.SetAttribute("Id", p.PropId.ToString());
                    pe.SetAttribute("Name", p.Name);
                    pe.SetAttribute("Value", Convert.ToString(p.Value, System.Globalization.CultureInfo.InvariantCulture));
                }
            }
            xml.Save(path);
            m_path = path;
        }
    }

    public partial class PropertySet : IEnumerable
    {
        private readonly List<Property> m_list = new List<Property>();

        internal PropertySet(string internalName)
        {
            InternalName = internalName;
        }

        public string InternalName { get; private set; }

        public int Count { get { return m_list.Count; } }

        /// <summary>Throws when the set has no property with that id.</summary>
        public Property get_ItemByPropId(int PropId)
        {
            Property p = m_list.Find(x => x.PropId == PropId);
            if (p == null)
                throw new ArgumentException("No property " + PropId + " in " + InternalName);
            return p;
        }

        /// <summary>Throws when the set has no property with that name.</summary>
        public Property get_Item(string Index)
        {
            Property p = m_list.Find(x => x.Name == Index);
            if (p == null)
                throw new ArgumentException("No property " + Index + " in " + InternalName);
            return p;
        }

        /// <summary>Adds a property; throws when the id or the name is taken.</summary>
        public Property Add(object PropValue, string Name, long PropId)
        {
            if (m_list.Exists(x => x.PropId == PropId || (Name != null && x.Name == Name)))
                throw new ArgumentException("Property " + Name + " (" + PropId + ") exists in " + InternalName);
            Property p = new Property((int)PropId, Name, PropValue);
            m_list.Add(p);
            return p;
        }

        public IEnumerator GetEnumerator()
        {
            return new List<Property>(m_list).GetEnumerator();
        }
    }

    public partial class Property
    {
        internal Property(int propId, string name, object value)
        {
            PropId = propId;
            Name = name;
            Value = value;
        }

        public int PropId { get; private set; }
        public string Name { get; private set; }
        public object Value { get; set; }
        /// <summary>
        /// The name of the value's .NET type in this stub, whereas the real property gives the
        /// object's type as an ObjectTypeEnum value.
        /// </summary>
        public object Type { get { return Value == null ? null : Value.GetType().Name; } }
        public string Expression { get { return Convert.ToString(Value); } }
        /// <summary>
        /// Always false in this stub, so Expression is just the value's text; the real property
        /// reports whether the value comes from an expression.
        /// </summary>
        public bool HasExpression { get { return false; } }
        public object InSets { get { return null; } }
        public int RevisionNumber { get { return 0; } }
    }

    public partial class PartComponentDefinition
    {
        internal XmlElement m_memberElement;

        public bool IsiPartMember { get { return m_memberElement != null; } }

        public iPartMember iPartMember
        {
            get
            {
                if (m_memberElement == null)
                    throw new InvalidOperationException("The part is not an iPart member.");
                return new iPartMember(this);
            }
        }
    }

    /// <summary>A factory member; breaking the link makes it an ordinary part (saved with the document).</summary>
    public partial class iPartMember
    {
        private readonly PartComponentDefinition m_definition;

        internal iPartMember(PartComponentDefinition definition)
        {
            m_definition = definition;
        }

        public void BreakLinkToFactory()
        {
            XmlElement e = m_definition.m_memberElement;
            e.ParentNode.RemoveChild(e);
            m_definition.m_memberElement = null;
        }
    }

    public partial class AssemblyComponentDefinition
    {
        internal XmlElement m_memberElement;

        public bool IsiAssemblyMember { get { return m_memberElement != null; } }

        public iAssemblyMember iAssemblyMember
        {
            get
            {
                if (m_memberElement == null)
                    throw new InvalidOperationException("The assembly is not an iAssembly member.");
                return new iAssemblyMember(this);
            }
        }
    }

    public partial class iAssemblyMember
    {
        private readonly AssemblyComponentDefinition m_definition;

        internal iAssemblyMember(AssemblyComponentDefinition definition)
        {
            m_definition = definition;
        }

        public void BreakLinkToFactory()
        {
            XmlElement e = m_definition.m_memberElement;
            e.ParentNode.RemoveChild(e);
            m_definition.m_memberElement = null;
        }
    }

    /// <summary>The member's file name; it can be changed.</summary>
    public partial class iPartTableRow
    {
        private string m_partName;

        public string PartName
        {
            get { return m_partName ?? MemberName; }
            set { m_partName = value; }
        }

        /// <summary>
        /// Always true in this stub, whereas the real row reports whether the member's file name
        /// may be changed.
        /// </summary>
        public bool PartNameModifiable { get { return true; } }
    }

    public partial class iAssemblyTableRow
    {
        private string m_documentName;

        public string DocumentName
        {
            get { return m_documentName ?? MemberName; }
            set { m_documentName = value; }
        }

        /// <summary>
        /// Always true in this stub, whereas the real row reports whether the member's file name
        /// may be changed.
        /// </summary>
        public bool DocumentNameModifiable { get { return true; } }
    }

    /// <summary>Workspace, content library, libraries and vault folders; shared by every server and application.</summary>
    public partial class FileLocations
    {
        private static string s_workspace = string.Empty;
        private static string s_contentCenterPath = string.Empty;
        private static readonly List<KeyValuePair<string, string>> s_libraries = new List<KeyValuePair<string, string>>();
        private static readonly Dictionary<string, string> s_libraryVaults = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private static string[] s_vaultData = { string.Empty, string.Empty, string.Empty, string.Empty };

        public string Workspace
        {
            get { return s_workspace; }
            set { s_workspace = value ?? string.Empty; }
        }

        public string ContentCenterPath
        {
            get { return s_contentCenterPath; }
            set { s_contentCenterPath = value ?? string.Empty; }
        }

        /// <summary>The libraries; entry 0 is the content library.</summary>
        public void Libraries(out int LibraryCount, ref Array LibraryNames, ref Array LibraryPaths)
        {
            string[] names = new string[s_libraries.Count + 1];
            string[] paths = new string[s_libraries.Count + 1];
            names[0] = "Content Center Files";
            paths[0] = s_contentCenterPath;
            for (int i = 0; i < s_libraries.Count; i++)
            {
                names[i + 1] = s_libraries[i].Key;
                paths[i + 1] = s_libraries[i].Value;
            }
            LibraryCount = names.Length;
            LibraryNames = names;
            LibraryPaths = paths;
        }

        /// <summary>Throws when the name is taken.</summary>
        public void AddLibrary(string LibraryName, string LibraryPath)
        {
            if (s_libraries.Exists(l => string.Equals(l.Key, LibraryName, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("Library exists: " + LibraryName);
            s_libraries.Add(new KeyValuePair<string, string>(LibraryName, LibraryPath));
        }

        /// <summary>Throws when there is no such library.</summary>
        public void RemoveLibrary(string LibraryName)
        {
            if (s_libraries.RemoveAll(l => string.Equals(l.Key, LibraryName, StringComparison.OrdinalIgnoreCase)) == 0)
                throw new ArgumentException("No library " + LibraryName);
            s_libraryVaults.Remove(LibraryName);
        }

        public void GetVaultData(out string PhysicalPath, out string VaultPath, out string WorkspaceVaultPath, out string InvVaultPath)
        {
            PhysicalPath = s_vaultData[0];
            VaultPath = s_vaultData[1];
            WorkspaceVaultPath = s_vaultData[2];
            InvVaultPath = s_vaultData[3];
        }

        public void SetVaultData(string PhysicalPath, string VaultPath, string WorkspaceVaultPath, string InvVaultPath)
        {
            s_vaultData = new[] { PhysicalPath ?? string.Empty, VaultPath ?? string.Empty, WorkspaceVaultPath ?? string.Empty, InvVaultPath ?? string.Empty };
        }

        /// <summary>Settings take effect at once in the stand-in.</summary>
        public void _ApplyCurrentSettings()
        {
        }

        public string _GetLibraryVault(string LibraryName)
        {
            string path;
            return s_libraryVaults.TryGetValue(LibraryName, out path) ? path : string.Empty;
        }

        public void _SetLibraryVault(string LibraryName, string VaultPath)
        {
            s_libraryVaults[LibraryName] = VaultPath ?? string.Empty;
        }
    }
}
