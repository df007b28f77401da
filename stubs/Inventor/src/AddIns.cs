// Stands in for the 3D CAD host's add-in list and its DWF translator add-in (writes a DWF package).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Xml;

namespace Inventor
{
    public partial class ApplicationAddIns : IEnumerable
    {
        private readonly List<ApplicationAddIn> m_list = new List<ApplicationAddIn>();

        internal void Add(ApplicationAddIn addIn)
        {
            m_list.Add(addIn);
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return m_list.GetEnumerator();
        }
    }

    public partial class ApplicationAddIn
    {
        protected ApplicationAddIn(string classId, string displayName)
        {
            ClassIdString = classId;
            DisplayName = displayName;
        }

        public string ClassIdString { get; private set; }
        public string DisplayName { get; private set; }
        public bool Activated { get; private set; }

        public void Activate()
        {
            // Only sets the flag in this stub, whereas the host's Activate loads and starts the
            // add-in.
            Activated = true;
        }
    }

    public abstract partial class TranslatorAddIn : ApplicationAddIn
    {
        protected TranslatorAddIn(string classId, string displayName) : base(classId, displayName)
        {
        }

        public abstract bool get_HasSaveCopyAsOptions(object SourceObject, TranslationContext Context, NameValueMap Options);

        public abstract void SaveCopyAs(object SourceObject, TranslationContext Context, NameValueMap Options, DataMedium TargetData);
    }

    /// <summary>
    /// Writes a DWF package (a zip) holding manifest.xml: the source document, its type and the
    /// options it was given (nested maps as nested elements).
    /// </summary>
    internal class DwfTranslatorAddIn : TranslatorAddIn
    {
        internal const string ClassId = "{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}";

        public DwfTranslatorAddIn() : base(ClassId, "Translator: DWF")
        {
        }

        public override bool get_HasSaveCopyAsOptions(object SourceObject, TranslationContext Context, NameValueMap Options)
        {
            // Leaves Options as given in this stub; the real translator fills the map with its
            // default export options.
            return SourceObject is Document;
        }

        public override void SaveCopyAs(object SourceObject, TranslationContext Context, NameValueMap Options, DataMedium TargetData)
        {
            if (!Activated)
                throw new InvalidOperationException("The translator is not activated.");
            Document doc = SourceObject as Document;
            if (doc == null)
                throw new ArgumentException("Nothing to translate.");
            if (Context.Type != IOMechanismEnum.kFileBrowseIOMechanism || string.IsNullOrEmpty(TargetData.FileName))
                throw new ArgumentException("No target file.");

            // The package holds only a manifest.xml here, whereas a real DWF from the translator
            // carries the model's viewable graphics.
            using (FileStream file = new FileStream(TargetData.FileName, FileMode.Create))
            using (ZipArchive zip = new ZipArchive(file, ZipArchiveMode.Create))
            using (Stream entry = zip.CreateEntry("manifest.xml").Open())
            using (XmlWriter writer = XmlWriter.Create(entry, new XmlWriterSettings { Indent = true }))
            {
                writer.WriteStartElement("DWF");
                writer.WriteAttributeString("Source", doc.FullFileName);
                writer.WriteAttributeString("DocumentType", doc.DocumentType.ToString());
                WriteMap(writer, Options);
                writer.WriteEndElement();
            }
        }

        private static void WriteMap(XmlWriter writer, NameValueMap map)
        {
            for (int i = 1; i <= map.Count; i++)
            {
                string name = map.get_Name(i);
                object value = map.get_Value(name);
                writer.WriteStartElement("Option");
                writer.WriteAttributeString("Name", name);
                if (value is NameValueMap)
                    WriteMap(writer, (NameValueMap)value);
                else
                    writer.WriteAttributeString("Value", Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                writer.WriteEndElement();
            }
        }
    }
}
