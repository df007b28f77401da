using System;
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FileDeleteStatus.
	/// </summary>
	[XmlType(TypeName = "FileDelStatus")]
	public class FileDeleteStatus
	{
		[XmlAttribute(AttributeName = "Code")]
		public int m_code;

		[XmlElement(ElementName = "File")]
		public Objects.File m_file;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FileDeleteStatus() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="ps"></param>
		public FileDeleteStatus(Connectivity.Document.Util.PurgeStatus ps) 
		{
			// ps.File must not be null, because the File constructor throws XmlSerializeException
			// on null.
			m_code = ps.Code; 

			m_file = new Objects.File(ps.File);
		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="statuses"></param>
		/// <returns></returns>
		static public Objects.FileDeleteStatus[] ToArray(ArrayList statuses)
		{
			// An empty list gives null. Every element must be a PurgeStatus or the cast throws.
			if (statuses.Count == 0) return null;

			Objects.FileDeleteStatus[] ret = new FileDeleteStatus[statuses.Count];

			for (int i=0; i<statuses.Count; i++)
				ret[i] = new Objects.FileDeleteStatus((Connectivity.Document.Util.PurgeStatus)statuses[i]);
			
			return ret;
		}
	}
}
