/*
 * Wraps each server list of delete restrictions as one serializable entry, giving the web layer an
 * array of restriction arrays.
 */
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FileDeleteRestrictionArray.
	/// </summary>
	[XmlType(TypeName = "FileDelRestricArray")]
	public class FileDeleteRestrictionArray
	{
		public Objects.FileDeleteRestriction[] FileDeleteRestrictions;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FileDeleteRestrictionArray() 
		{
		}

		public FileDeleteRestrictionArray(FileDeleteRestriction[] restrictions) 
		{
			FileDeleteRestrictions = restrictions;
		}

		/// <summary>
		/// The outer list must be non-null, since its Count is read directly. An empty list gives a
		/// zero-length array, not null. Each element must be an ArrayList, and
		/// FileDeleteRestriction.ToArray returns null for an empty inner list, so that entry's
		/// array is null.
		/// </summary>
		public static void SetArray(out FileDeleteRestrictionArray[] restrictionArrayArr, ArrayList restrictionArrayArrList) 
		{
			restrictionArrayArr = null;

			restrictionArrayArr = new FileDeleteRestrictionArray[restrictionArrayArrList.Count];
		
			for (int i=0; i<restrictionArrayArrList.Count; i++) 
			{
				FileDeleteRestriction[] internalArr = FileDeleteRestriction.ToArray(
					(ArrayList)restrictionArrayArrList[i]);

				restrictionArrayArr[i] = new FileDeleteRestrictionArray(
					internalArr);
			}
		}
	}
}
