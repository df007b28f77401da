using System;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Expose the web service layer schema object: FileNamingDescription.
	/// </summary>
	[XmlType(TypeName = "FileNmngDescr")]
	public class FileNamingDescription
	{
		/// <summary>
		/// The XmlAttribute names, not the field names, are what clients see. The get-only
		/// properties are not serialized, so these public fields carry the data.
		/// </summary>
		[XmlAttribute(AttributeName = "SchemeId")]
		public long m_schemeId; 

		[XmlAttribute(AttributeName = "Val")]
		public string m_value;

		[XmlAttribute(AttributeName = "Num")]
		public long m_number; 

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FileNamingDescription() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="srvFileNamingDescription"></param>
		public FileNamingDescription(Connectivity.Document.Objects.FileNamingDescription srvFileNamingDescription) 
		{
			 m_schemeId = srvFileNamingDescription.SchemeId;
			 m_value = srvFileNamingDescription.Value;
			 m_number = srvFileNamingDescription.Number;
		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="descriptions"></param>
		/// <returns></returns>
		static public FileNamingDescription[] ToArray(ArrayList descriptions)
		{
			// An empty list gives null, not an empty array. The list itself must not be null, and
			// every element must be a server-side FileNamingDescription or the cast throws.
			if (descriptions.Count == 0) return null;

			FileNamingDescription[] ret = new FileNamingDescription[descriptions.Count];

			for (int i=0; i<descriptions.Count; i++)
				ret[i] = new FileNamingDescription((Connectivity.Document.Objects.FileNamingDescription)descriptions[i]);
			
			return ret;
		}

		/// <summary>
		/// Convert an array of WebServices object to an array of server side object.
		/// </summary>
		/// <param name="descriptions"></param>
		/// <returns></returns>
		static public Connectivity.Document.Objects.FileNamingDescription[] FromArray(FileNamingDescription[] descriptions)
		{
			// Expects a non-null array with no null elements. The result keeps the input's length
			// and order.
			Connectivity.Document.Objects.FileNamingDescription[] ret = new Connectivity.Document.Objects.FileNamingDescription[descriptions.Length];

			for (int i=0; i<descriptions.Length; i++)
			{
				FileNamingDescription desc = descriptions[i];
				ret[i] = new Connectivity.Document.Objects.FileNamingDescription(desc.SchemeId, desc.Value, desc.Number);
			}
			return ret;
		}

		/// <summary>
		/// Access to the scheme id of the file naming description.
		/// </summary>
		public long SchemeId
		{
			get{ return m_schemeId; }
		}
		
		/// <summary>
		/// Access to the value of the file naming description.
		/// </summary>
		public string Value
		{
			get{ return m_value; }
		}
		
		/// <summary>
		/// Access to the number of the file naming description.
		/// </summary>
		public long Number
		{
			get{ return m_number; }
		}
	}
}
