using System;
using Connectivity.Document.Util;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: FolderDeleteRestrictionArray.
	/// </summary>
	[XmlType(TypeName = "FolderDelRestricArray")]
	public class FolderDeleteRestrictionArray
	{
		public Objects.FolderDeleteRestriction[] FolderDeleteRestrictions;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public FolderDeleteRestrictionArray() 
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		public FolderDeleteRestrictionArray(FolderDeleteRestriction[] restrictions) 
		{
			FolderDeleteRestrictions = restrictions;
		}

		/// <summary>
		/// Convert a list of server side restriction lists into an array of instances of this class.
		/// </summary>
		public static void SetArray(out FolderDeleteRestrictionArray[] restrictionArrayArr, ArrayList restrictionArrayArrList) 
		{
			// The list must not be null. An empty list gives an empty array, not null. Each
			// element must be an ArrayList, and an empty inner list gives a wrapper whose
			// FolderDeleteRestrictions is null.
			restrictionArrayArr = null;

			restrictionArrayArr = new FolderDeleteRestrictionArray[restrictionArrayArrList.Count];
		
			for (int i=0; i<restrictionArrayArrList.Count; i++) 
			{
				FolderDeleteRestriction[] internalArr = FolderDeleteRestriction.ToArray(
					(ArrayList)restrictionArrayArrList[i]);

				restrictionArrayArr[i] = new FolderDeleteRestrictionArray(
					internalArr);
			}
		}
	}
}
