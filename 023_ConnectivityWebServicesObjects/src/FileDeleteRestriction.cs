using System;
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FileDeleteRestriction.
	/// </summary>
	[XmlType(TypeName = "FileDelRestric")]
	public class FileDeleteRestriction
	{
		/// <summary>
		/// Code and the Info attribute take Code and Param straight from the server
		/// DeleteRestriction, with no translation.
		/// </summary>
		[XmlAttribute(AttributeName = "Code")]
		public int m_code;

		[XmlAttribute(AttributeName = "Info")]
		public string m_param;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FileDeleteRestriction() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="de"></param>
		public FileDeleteRestriction(
			Connectivity.Document.Util.DeleteRestriction de) 
		{
			m_code = de.Code; 
			m_param = de.Param;
		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="restrictions"></param>
		/// <returns></returns>
		static public Objects.FileDeleteRestriction[] ToArray(ArrayList restrictions)
		{
			// An empty list gives null, not an empty array. Elements must be DeleteRestriction
			// instances or the cast throws.
			if (restrictions.Count == 0) return null;

			Objects.FileDeleteRestriction[] ret = new FileDeleteRestriction[restrictions.Count];

			for (int i=0; i<restrictions.Count; i++)
				ret[i] = new Objects.FileDeleteRestriction((Connectivity.Document.Util.DeleteRestriction)restrictions[i]);
			
			return ret;
		}
	}
}
