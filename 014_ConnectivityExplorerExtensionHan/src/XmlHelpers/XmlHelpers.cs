/*
 * Classes for XML serialization of a redirection document, plus a writer that produces indented
 * XML with no declaration. RedirectionsOuterTag is the root element named Redirections. It holds a
 * schema version, LastSave, an old and a new Location, and two Redirections lists, one for
 * databases and one for documents. Each Redirection carries an index and an old and a new
 * Location. CustomXmlSerialization turns any such object into a string through
 * XmlTextWriterFormattedNoDeclaration.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.IO;
using System.Text;

using Connectivity.Common.Utils;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor.XmlHelpers
{

    public class CustomXmlSerialization
    {
        public static string SerializeToString(object objectToSerialize)
        {
            XmlSerializerNamespaces xmlNamespace = new XmlSerializerNamespaces();

            // Mapping the empty prefix to the empty namespace stops XmlSerializer from adding
            // xmlns:xsi and xmlns:xsd attributes to the root element.
            xmlNamespace.Add("", "");
            // The serializer is built from the runtime type, so a null argument throws here.
            XmlSerializer xs = new XmlSerializer(objectToSerialize.GetType());

            StringWriter sw = new StringWriter();

            
            // Output is indented and leaves out the <?xml ... ?> line, because that writer's
            // WriteStartDocument does nothing.
            XmlWriter xw = new XmlTextWriterFormattedNoDeclaration(sw);

            xs.Serialize(xw, objectToSerialize, xmlNamespace);

            StringBuilder sb = sw.GetStringBuilder();
            
            return sb.ToString();
        }
    }

    public class LastSave
    {
        private string m_revisionID;

        public LastSave()
        {

        }

        /// <summary>
        /// Written as a revisionID attribute on the LastSave element.
        /// </summary>
        [XmlAttribute(AttributeName = "revisionID")]
        public string RevisionID
        {
            get { return m_revisionID; }
            set { m_revisionID = value; }
        }
    }

    public class Location
    {
        private string m_fullPath;
        private string m_relativePath;

        public Location()
        {
        }

        /// <summary>
        /// FullPath and RelPath are written as attributes of whichever element holds this Location,
        /// such as OldLoc or NewLoc.
        /// </summary>
        [XmlAttribute(AttributeName = "FullPath")]
        public string FullPath
        {
            get { return m_fullPath; }
            set { m_fullPath = value; }
        }

        [XmlAttribute(AttributeName = "RelPath")]
        public string RelativePath
        {
            get { return m_relativePath; }
            set { m_relativePath = value; }
        }
    }

    public class Redirection
    {
        int m_index;
        Location m_oldLoc;
        Location m_newLoc;

        public Redirection()
        {}

        /// <summary>
        /// FindRedirectionByIndex matches against this value. Nothing here prevents two entries
        /// from sharing an index.
        /// </summary>
        [XmlAttribute(AttributeName = "Index")]
        public int Index
        {
            get { return m_index; }
            set { m_index = value; }
        }

        public Location OldLoc
        {
            get { return m_oldLoc; }
            set { m_oldLoc = value; }
        }

        public Location NewLoc
        {
            get { return m_newLoc; }
            set { m_newLoc = value; }
        }
    }

    public class Redirections
    {
        private List<Redirection> m_redirectionList;

        public Redirections()
        {

        }

        /// <summary>
        /// An empty name makes the element name default to the member name. Each list item is
        /// therefore written as a repeated Redirection element directly inside the parent, with no
        /// wrapping list element.
        /// </summary>
        [XmlElement("")] 
        public List<Redirection> Redirection
        {
            get { return m_redirectionList; }
            set { m_redirectionList = value; }
        }

        /// <summary>
        /// Return number of redirections in list.
        /// </summary>
        [XmlAttribute]
        public int Count
        {
            // Worked out from the list, giving 0 when the list is null. It is written as a Count
            // attribute.
            get 
            { 
                if (m_redirectionList != null)
                    return m_redirectionList.Count; 
                else
                    return 0;
            }
            // The empty setter lets XmlSerializer read the attribute back in while ignoring it, so
            // Count always reflects the list.
            set { }
        }
    }

    /// <summary>
    /// Serialized under the root name Redirections even though the class is named
    /// RedirectionsOuterTag.
    /// </summary>
    [XmlRoot(ElementName="Redirections")]
    public class RedirectionsOuterTag
    {
        public RedirectionsOuterTag()
        { }

        [XmlAttribute]
        public string SchemaVersion
        {
            get{return m_schemaVersion;}
            set{m_schemaVersion = value;}
        }

        /// <summary>
        /// Stays "1.0" unless a caller or deserialized input sets another value.
        /// </summary>
        private string m_schemaVersion = "1.0";

        public LastSave LastSave
        {
            get { return m_lastSave;}
            set{m_lastSave = value;}
        }
        private LastSave m_lastSave;

        public Location OldLoc
        {
            get {return m_oldLoc;}
            set{m_oldLoc = value;}
        }
        private Location m_oldLoc;

        public Location NewLoc
        {
            get{return m_newLoc;}
            set{m_newLoc = value;}
        }
        private Location m_newLoc;

        public Redirections DatabaseRedirections
        {
            get { return m_databaseRedirections;}
            set{ m_databaseRedirections = value;}
        }
        private Redirections m_databaseRedirections;

        public Redirections DocumentRedirections
        {
            get { return m_documentRedirections;}
            set{ m_documentRedirections = value;}
        }
        private Redirections m_documentRedirections;

        /// <summary>
        /// Chooses the database or document set, then returns the first entry whose Index matches,
        /// or null. The chosen Redirections and its list must not be null, or the foreach throws.
        /// </summary>
        public Redirection FindRedirectionByIndex(int redirectionIndex, bool isDatabaseRedirection)
        {
            Redirections redirections;

            if (isDatabaseRedirection)
                redirections = m_databaseRedirections;
            else
                redirections = m_documentRedirections;

            foreach(Redirection current in redirections.Redirection)
            {
                if (current.Index == redirectionIndex)
                    return current;
            }

            return null;
        }
    }

    /// <summary>
    /// Indentation is turned on in the constructor, so every string from SerializeToString is
    /// multi-line.
    /// </summary>
    public class XmlTextWriterFormattedNoDeclaration : XmlTextWriter
    {
        public XmlTextWriterFormattedNoDeclaration(TextWriter w)
            : base(w)
        {
            Formatting = Formatting.Indented;
        }

        /// <summary>
        /// Left empty so that no XML declaration is written when the serializer starts the
        /// document.
        /// </summary>
        public override void WriteStartDocument()
        {
        }
    }
}
