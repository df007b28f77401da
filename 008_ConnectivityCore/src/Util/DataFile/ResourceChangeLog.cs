using System.Text;

using System.Xml.Serialization;
using System.IO;
using System.Xml;
using Connectivity.Core.Objects;


namespace Connectivity.Core.Util.DataFile
{
    /// <summary>
    ///This class is to write and read resource change log file
    /// </summary>
    public class ResourceChangeLog
    {
        static readonly string FileName = "ResourceChangeLog.xml";
        /// <summary>
        /// This method is to open the file by the given path and put the read data into the ResourceChangeLogs instance 
        /// </summary>
        /// <param name="path">File path</param>
        /// <param name="rcls">Instance of ResourceChangeLogs</param>
        public static void Open(string path, ResourceChangeLogs rcls)
        {
            string filePath = Path.Combine(path, ResourceChangeLog.FileName);
            using (TextReader sr = new StreamReader(filePath, System.Text.Encoding.Unicode))
            using (XmlReader reader = XmlReader.Create(sr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                XmlSerializer xs = new XmlSerializer(typeof(ResourceChangeLogs));
                ResourceChangeLogs _rcls = xs.Deserialize(reader) as ResourceChangeLogs;
                rcls.ResourceChangeLogArray = _rcls.ResourceChangeLogArray;
            }
        }

        /// <summary>
        /// The method is to serialize and save file data into the given path
        /// </summary>
        /// <param name="rcls">Instance of ResourceChangeLogs</param>
        /// <param name="path">File path</param>
        public static void Save(ResourceChangeLogs rcls, string path)
        {
            string filePath = Path.Combine(path, ResourceChangeLog.FileName);
            using (XmlTextWriter writer = new XmlTextWriter(filePath, System.Text.Encoding.Unicode))
            {
                XmlSerializer xs = new XmlSerializer(typeof(ResourceChangeLogs));
                //Serialize the object for saving to file.
                xs.Serialize(writer, rcls);
            }
        }
    }
}
