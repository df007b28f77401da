/*
 * Wraps DependencyRestriction results from Connectivity.Document.Util as XML attributes: a code, a
 * file id, a file name and an info string. Single objects are copied by Set. The two static
 * helpers turn an ArrayList of restrictions into an array, or into null when the list is empty.
 */
using System.Xml.Serialization;
using Connectivity.Document.Util;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for FileAssocRestric.
	/// </summary>
	[XmlType("FileAssocRestric")]
	public class FileAssociationRestriction
	{
		[XmlAttribute(AttributeName="Code")] public int m_code;
		[XmlAttribute(AttributeName="FileId")] public long m_id;
		[XmlAttribute(AttributeName="FileName")] public string m_fileName;
		[XmlAttribute(AttributeName="Info")] public string m_info;

		public FileAssociationRestriction()
		{
		}

		public FileAssociationRestriction(DependencyRestriction d)
		{
			Set(d);
		}
		
		/// <summary>
		/// There is no null guard here; a null restriction fails on the first field read.
		/// </summary>
		public void Set(DependencyRestriction d)
		{
			m_code = d.Code;
			m_id = d.Id;
			m_fileName = d.FileName;
			m_info = d.Info;
		}

		/// <summary>
		/// The list is cast as a whole by ArrayList.ToArray(Type), so an element of any other type
		/// throws InvalidCastException before any conversion.
		/// </summary>
		public static void SetArray(out FileAssociationRestriction[] depRestricArr, System.Collections.ArrayList depRestricArrList)
		{
			depRestricArr = null;

			Connectivity.Document.Util.DependencyRestriction[] tmpArr = 
				(Connectivity.Document.Util.DependencyRestriction[]) depRestricArrList.ToArray
				(typeof(Connectivity.Document.Util.DependencyRestriction));


			if(tmpArr.Length > 0)
			{		
				depRestricArr = new FileAssociationRestriction[tmpArr.Length];

				for(int i=0; i<tmpArr.Length; i++)
				{
					depRestricArr[i] = new FileAssociationRestriction(tmpArr[i]);
				}
			}
		}

		/// <summary>
		/// Elements are cast one at a time. Each must be a non-null DependencyRestriction, because
		/// the constructor reads its fields directly.
		/// </summary>
		public static FileAssociationRestriction[] ToArray(System.Collections.ArrayList restrictions)
		{
			if (restrictions.Count == 0)
				return null;

			FileAssociationRestriction[] result = new FileAssociationRestriction[restrictions.Count];

			for (int i = 0; i < restrictions.Count; i++)
			{
				result[i] = new FileAssociationRestriction((DependencyRestriction)restrictions[i]);
			}
			return result;
		}
	}
}
