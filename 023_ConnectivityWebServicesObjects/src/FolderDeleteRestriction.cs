using System;
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FolderDeleteRestriction.
	/// </summary>
	[XmlType(TypeName = "FolderDelRestric")]
	public class FolderDeleteRestriction
	{
		[XmlAttribute(AttributeName = "Code")]
		public int m_code;

		[XmlAttribute(AttributeName = "Info")]
		public string m_param;
		
		/// <summary>
		/// Code, Info and Info2 are copied from DeleteFolderRestriction's Code, Param and Param2
		/// with no translation.
		/// </summary>
		[XmlAttribute(AttributeName = "Info2")]
		public string m_param2;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FolderDeleteRestriction() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="de"></param>
		public FolderDeleteRestriction(
			Connectivity.Document.Util.DeleteFolderRestriction de) 
		{
			m_code = de.Code; 
			m_param = de.Param;
			m_param2 = de.Param2;
		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="restrictions"></param>
		/// <returns></returns>
		static public Objects.FolderDeleteRestriction[] ToArray(ArrayList restrictions)
		{
			// An empty list gives null, not an empty array. Elements must be
			// DeleteFolderRestriction instances or the cast throws.
			if (restrictions.Count == 0) return null;

			Objects.FolderDeleteRestriction[] ret = new FolderDeleteRestriction[restrictions.Count];

			for (int i=0; i<restrictions.Count; i++)
				ret[i] = new Objects.FolderDeleteRestriction((Connectivity.Document.Util.DeleteFolderRestriction)restrictions[i]);
			
			return ret;
		}
	}
}
