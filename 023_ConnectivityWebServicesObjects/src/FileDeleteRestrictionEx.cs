/*
 * Turns purge restrictions into records that XmlSerializer can write as attributes. Each record
 * copies the code, ids, version number and two parameters from a PurgeRestriction, and ToArray
 * maps an ArrayList of restrictions to an array.
 */
using System.Xml.Serialization;
using System.Collections;
using Connectivity.Document.Util;
using Connectivity.Document;

namespace Connectivity.Web.Services.Objects
{
    [XmlType("FileDelRestricEx")]
    public class FileDeleteRestrictionEx
    {
        [XmlAttribute("MasterId")]
        public long m_masterId = -1;

        [XmlAttribute("FileId")]
        public long m_iterationId = -1;

        [XmlAttribute("VerNum")]
        public int m_iterationNumber = -1;

        [XmlAttribute("Code")]
        public int m_code = 0;

        [XmlAttribute("Param")]
        public string m_param;

        [XmlAttribute("Param2")]
        public string m_param2;


        /// <summary>
        /// XmlSerializer needs this parameterless constructor, and objects built through it keep
        /// the -1 and 0 field defaults.
        /// </summary>
        public FileDeleteRestrictionEx()
        {
        }

        public FileDeleteRestrictionEx(PurgeRestriction pr)
        {
            m_code = pr.Code;
            m_masterId = pr.MasterId;
            m_iterationId = pr.IterationId;
            m_iterationNumber = pr.IterationNumber;

            m_param = pr.Param;
            m_param2 = pr.Param2;
        }

        public static FileDeleteRestrictionEx[] ToArray(ArrayList restrictions)
        {
            // An empty list yields null rather than an empty array, so callers must check for
            // null.
            if (restrictions.Count == 0)
            {
                return null;
            }
            FileDeleteRestrictionEx[] restrictionsArray = new FileDeleteRestrictionEx[restrictions.Count];
            for (int i = 0; i < restrictions.Count; i++)
            {
                // Every element must be a PurgeRestriction, or this cast throws
                // InvalidCastException.
                restrictionsArray[i] = new FileDeleteRestrictionEx((PurgeRestriction)restrictions[i]);
            }
            return restrictionsArray;
        }
    }
}
