// Stands in for the 3D CAD host's documents: parts, assemblies, drawings and presentations opened from files.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Inventor
{
    public enum DocumentTypeEnum
    {
        kUnknownDocumentObject = 12289,
        kPartDocumentObject = 12290,
        kAssemblyDocumentObject = 12291,
        kDrawingDocumentObject = 12292,
        kPresentationDocumentObject = 12293,
        kDesignElementDocumentObject = 12294,
        kForeignModelDocumentObject = 12295,
        kSATFileDocumentObject = 12296,
        kNoDocument = 12297,
    }

    public enum DesignViewTypeEnum
    {
        kMasterDesignViewType = 59393,
        kPublicDesignViewType = 59394,
        kPrivateDesignViewType = 59395,
        kTransientDesignViewType = 59396,
    }

    /// <summary>
    /// The open documents. A model file is any file with a known extension; if it holds XML, its
    /// elements describe the model (Member, DesignView, PositionalRepresentation).
    /// </summary>
    public partial class Documents : IEnumerable
    {
        private readonly Application m_application;
        private readonly List<Document> m_list = new List<Document>();

        internal Documents(Application application)
        {
            m_application = application;
        }

        internal Document Active { get; private set; }

        public int Count
        {
            get { return m_list.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return new List<Document>(m_list).GetEnumerator();
        }

        /// <summary>Opens the file (throws when it is missing or of an unknown kind).</summary>
        public Document Open(string FullDocumentName, bool OpenVisible)
        {
            if (!File.Exists(FullDocumentName))
                throw new FileNotFoundException("File not found: " + FullDocumentName, FullDocumentName);
            Document doc;
            switch (Path.GetExtension(FullDocumentName).ToLowerInvariant())
            {
                case ".ipt": doc = new PartDocument(); break;
                case ".iam": doc = new AssemblyDocument(); break;
                case ".idw":
                case ".dwg": doc = new DrawingDocument(); break;
                case ".ipn": doc = new PresentationDocument(); break;
                default: throw new ArgumentException("Unknown document type: " + FullDocumentName);
            }
            doc.Load(this, Path.GetFullPath(FullDocumentName));
            m_list.Add(doc);
            // OpenVisible only decides whether the document becomes Active in this stub; no window
            // is shown, unlike the host, which opens a visible document in a window of its own.
            if (OpenVisible)
                Active = doc;
            return doc;
        }

        internal void Remove(Document doc)
        {
            m_list.Remove(doc);
            if (Active == doc)
                Active = m_list.Count > 0 ? m_list[m_list.Count - 1] : null;
        }

        internal void CloseAll()
        {
            foreach (Document doc in new List<Document>(m_list))
                doc.Close(true);
        }
    }

    public partial class _Document
    {
        internal Documents m_owner;

        public string FullFileName { get; internal set; }

        public string DisplayName
        {
            get { return Path.GetFileName(FullFileName); }
        }

        public virtual DocumentTypeEnum DocumentType
        {
            get { return DocumentTypeEnum.kUnknownDocumentObject; }
        }

        /// <summary>Closes the document; the stand-in has no unsaved changes to keep or drop.</summary>
        public void Close(bool SkipSave)
        {
            if (m_owner == null)
                throw new InvalidOperationException("The document is closed.");
            m_owner.Remove(this as Document);
            m_owner = null;
        }
    }

    public partial class Document : _Document
    {
        internal void Load(Documents owner, string fullFileName)
        {
            m_owner = owner;
            FullFileName = fullFileName;
            XmlElement root = null;
            using (StreamReader reader = new StreamReader(fullFileName))
            {
                if (reader.Peek() == '<')
                {
                    XmlDocument xml = new XmlDocument();
                    xml.Load(reader);
                    root = xml.DocumentElement;
                }
            }
            LoadModel(root);
        }

        /// <summary>Reads the model description; root is null for a file that holds none.</summary>
        internal virtual void LoadModel(XmlElement root)
        {
        }

        internal static List<string> Names(XmlElement root, string element)
        {
            List<string> names = new List<string>();
            if (root != null)
                foreach (XmlElement e in root.GetElementsByTagName(element))
                    names.Add(e.GetAttribute("Name"));
            return names;
        }

        internal static string DefaultMember(XmlElement root)
        {
            if (root != null)
                foreach (XmlElement e in root.GetElementsByTagName("Member"))
                    if (e.GetAttribute("Default") == "true")
                        return e.GetAttribute("Name");
            return null;
        }
    }

    public partial class PartDocument : Document
    {
        public override DocumentTypeEnum DocumentType
        {
            get { return DocumentTypeEnum.kPartDocumentObject; }
        }

        public PartComponentDefinition ComponentDefinition { get; private set; }

        internal override void LoadModel(XmlElement root)
        {
            ComponentDefinition = new PartComponentDefinition(Names(root, "Member"), DefaultMember(root));
        }
    }

    public partial class AssemblyDocument : Document
    {
        public override DocumentTypeEnum DocumentType
        {
            get { return DocumentTypeEnum.kAssemblyDocumentObject; }
        }

        public AssemblyComponentDefinition ComponentDefinition { get; private set; }

        internal override void LoadModel(XmlElement root)
        {
            // Every assembly has the master design view and the master positional representation.
            List<DesignViewRepresentation> views = new List<DesignViewRepresentation>();
            views.Add(new DesignViewRepresentation("Master", DesignViewTypeEnum.kMasterDesignViewType));
            if (root != null)
                foreach (XmlElement e in root.GetElementsByTagName("DesignView"))
                    views.Add(new DesignViewRepresentation(e.GetAttribute("Name"),
                        e.GetAttribute("Type") == "Private" ? DesignViewTypeEnum.kPrivateDesignViewType : DesignViewTypeEnum.kPublicDesignViewType));
            List<PositionalRepresentation> positions = new List<PositionalRepresentation>();
            positions.Add(new PositionalRepresentation("Master"));
            foreach (string name in Names(root, "PositionalRepresentation"))
                positions.Add(new PositionalRepresentation(name));
            ComponentDefinition = new AssemblyComponentDefinition(Names(root, "Member"), DefaultMember(root),
                new RepresentationsManager(new DesignViewRepresentations(views), new PositionalRepresentations(positions)));
        }
    }

    public partial class DrawingDocument : Document
    {
        public override DocumentTypeEnum DocumentType
        {
            get { return DocumentTypeEnum.kDrawingDocumentObject; }
        }
    }

    public partial class PresentationDocument : Document
    {
        public override DocumentTypeEnum DocumentType
        {
            get { return DocumentTypeEnum.kPresentationDocumentObject; }
        }
    }

    public partial class ComponentDefinition
    {
    }

    public partial class PartComponentDefinition : ComponentDefinition
    {
        private readonly iPartFactory m_factory;

        internal PartComponentDefinition(List<string> members, string defaultMember)
        {
            if (members.Count > 0)
                m_factory = new iPartFactory(members, defaultMember);
        }

        public bool IsiPartFactory
        {
            get { return m_factory != null; }
        }

        /// <summary>Throws when the part is no factory.</summary>
        public iPartFactory iPartFactory
        {
            get
            {
                if (m_factory == null)
                    throw new InvalidOperationException("The part is not an iPart factory.");
                return m_factory;
            }
        }
    }

    public partial class AssemblyComponentDefinition : ComponentDefinition
    {
        private readonly iAssemblyFactory m_factory;

        internal AssemblyComponentDefinition(List<string> members, string defaultMember, RepresentationsManager representations)
        {
            if (members.Count > 0)
                m_factory = new iAssemblyFactory(members, defaultMember);
            RepresentationsManager = representations;
        }

        public bool IsiAssemblyFactory
        {
            get { return m_factory != null; }
        }

        public iAssemblyFactory iAssemblyFactory
        {
            get
            {
                if (m_factory == null)
                    throw new InvalidOperationException("The assembly is not an iAssembly factory.");
                return m_factory;
            }
        }

        public RepresentationsManager RepresentationsManager { get; private set; }
    }

    public partial class iPartFactory
    {
        internal iPartFactory(List<string> members, string defaultMember)
        {
            TableRows = members.ConvertAll(m => new iPartTableRow(m));
            if (defaultMember != null)
                DefaultRow = TableRows.Find(r => r.MemberName == defaultMember);
        }

        public List<iPartTableRow> TableRows { get; private set; }

        /// <summary>Null when the table marks no row as the default.</summary>
        public iPartTableRow DefaultRow { get; private set; }
    }

    public partial class iPartTableRow
    {
        internal iPartTableRow(string memberName)
        {
            MemberName = memberName;
        }

        public string MemberName { get; private set; }
    }

    public partial class iAssemblyFactory
    {
        internal iAssemblyFactory(List<string> members, string defaultMember)
        {
            TableRows = members.ConvertAll(m => new iAssemblyTableRow(m));
            if (defaultMember != null)
                DefaultRow = TableRows.Find(r => r.MemberName == defaultMember);
        }

        public List<iAssemblyTableRow> TableRows { get; private set; }

        public iAssemblyTableRow DefaultRow { get; private set; }
    }

    public partial class iAssemblyTableRow
    {
        internal iAssemblyTableRow(string memberName)
        {
            MemberName = memberName;
        }

        public string MemberName { get; private set; }
    }

    public partial class RepresentationsManager
    {
        internal RepresentationsManager(DesignViewRepresentations designViews, PositionalRepresentations positions)
        {
            DesignViewRepresentations = designViews;
            PositionalRepresentations = positions;
        }

        public DesignViewRepresentations DesignViewRepresentations { get; private set; }
        public PositionalRepresentations PositionalRepresentations { get; private set; }
    }

    /// <summary>1-based.</summary>
    public partial class DesignViewRepresentations
    {
        private readonly List<DesignViewRepresentation> m_list;

        internal DesignViewRepresentations(List<DesignViewRepresentation> list)
        {
            m_list = list;
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        public DesignViewRepresentation this[int index]
        {
            get { return m_list[index - 1]; }
        }
    }

    public partial class DesignViewRepresentation
    {
        internal DesignViewRepresentation(string name, DesignViewTypeEnum type)
        {
            Name = name;
            DesignViewType = type;
        }

        public string Name { get; private set; }
        public DesignViewTypeEnum DesignViewType { get; private set; }
    }

    /// <summary>1-based.</summary>
    public partial class PositionalRepresentations
    {
        private readonly List<PositionalRepresentation> m_list;

        internal PositionalRepresentations(List<PositionalRepresentation> list)
        {
            m_list = list;
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        public PositionalRepresentation this[int index]
        {
            get { return m_list[index - 1]; }
        }
    }

    public partial class PositionalRepresentation
    {
        internal PositionalRepresentation(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }
}
