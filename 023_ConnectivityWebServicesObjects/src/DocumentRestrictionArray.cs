/*
 * Wraps each server restriction list as one serializable entry, giving the web layer an array of
 * restriction arrays.
 */
using Connectivity.Document.Objects;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects 
{
	/// <summary>
	/// Express the web service layer schema object: DocumentRestrictionArray.
	/// </summary>
	[XmlType(TypeName = "DocRestricArray")]
	public class DocumentRestrictionArray 
	{
		public Objects.DocumentRestriction[] Restrictions;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public DocumentRestrictionArray() 
		{
		}

		public DocumentRestrictionArray(DocumentRestriction[] restrictions) 
		{
			Restrictions = restrictions;
		}

		/// <summary>
		/// A null or empty outer list gives null. Each element must be a DocumentRestrictions, or
		/// the cast throws InvalidCastException. The inner SetArray returns null for a null or
		/// empty inner list and turns null entries into empty DocumentRestriction objects, so an
		/// entry's Restrictions may be null.
		/// </summary>
		public static void SetArray(out DocumentRestrictionArray[] restricArrays, ArrayList restricArrayList) 
		{
			restricArrays = null;
			if (restricArrayList!=null && restricArrayList.Count>0) 
			{
				restricArrays = new DocumentRestrictionArray[restricArrayList.Count];
				for (int i=0; i<restricArrayList.Count; i++) 
				{
					DocumentRestriction[] internalArr;
					DocumentRestriction.SetArray(
						out internalArr, 
						(Connectivity.Document.Util.DocumentRestrictions)restricArrayList[i]);
					restricArrays[i] = new DocumentRestrictionArray(
						internalArr);
				}
			}
		}
	}
}
