/*
 * Converts scheme item numbers between the server type and an XML-attribute web type. Each one
 * links a parent id and a child id under a scheme id, with an integer item number. Set copies a
 * single server object, and the paired static ToArray overloads convert arrays in each direction.
 * Both overloads return null for null or empty input.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for BOMSchmItemNum.
	/// </summary>
	[XmlType("BOMSchmItemNum")]
	public class BOMSchemeItemNumber
	{
		/// <summary>
		/// All five numeric fields default to -1, so an empty or partly deserialized object reports
		/// -1 for every missing attribute.
		/// </summary>
		[XmlAttribute(AttributeName="Id")] public long m_id=-1;
		[XmlAttribute(AttributeName="ParId")] public long m_parentId=-1;
		[XmlAttribute(AttributeName="CldId")] public long m_childId=-1;
		[XmlAttribute(AttributeName="SchmId")] public long m_schemeId=-1;
		[XmlAttribute(AttributeName="ItemNum")] public int m_itemNumber=-1;


		public BOMSchemeItemNumber()
		{
			
		}

		public BOMSchemeItemNumber(long id, long parentId, long childId, long schemeId, int itemNumber)
		{
			this.m_id = id;
			this.m_parentId = parentId;
			this.m_childId = childId;
			this.m_schemeId = schemeId;
			this.m_itemNumber = itemNumber;
		}
		public BOMSchemeItemNumber(Connectivity.Document.Objects.BOMSchemeItemNumber srvobj)
		{
			this.Set(srvobj);
		}

		/// <summary>
		/// A null source throws XmlSerializeException; otherwise all five fields are replaced.
		/// </summary>
		public void Set(Connectivity.Document.Objects.BOMSchemeItemNumber srvobj)
		{
			if(srvobj == null)
			{
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMSchemeItemNumber));
			}

			m_id = srvobj.SchemeItemNumberId;
			m_parentId = srvobj.ParentId;
			m_childId = srvobj.ChildId;
			m_schemeId = srvobj.SchemeId;
			m_itemNumber = srvobj.ItemNumber;
			
		}

		/// <summary>
		/// Every server element passes through Set, so a single null element throws and no array is
		/// returned.
		/// </summary>
		public static BOMSchemeItemNumber[] ToArray(Connectivity.Document.Objects.BOMSchemeItemNumber[] srvobjs)
		{
			BOMSchemeItemNumber[] webobjs = null;

			if(srvobjs != null && srvobjs.Length > 0)
			{
				int l = srvobjs.Length;

				webobjs = new BOMSchemeItemNumber[l];

				for(int i=0;i<l;i++)
				{
					webobjs[i] = new BOMSchemeItemNumber(srvobjs[i]);
				}
			}

			return webobjs;
		}

		/// <summary>
		/// Elements here are read without a null check, so every entry of a non-empty web array has
		/// to be non-null.
		/// </summary>
		public static Connectivity.Document.Objects.BOMSchemeItemNumber[] ToArray(BOMSchemeItemNumber[] webobjs)
		{
			Connectivity.Document.Objects.BOMSchemeItemNumber[] srvobjs = null;

			if(webobjs != null && webobjs.Length > 0)
			{
				int l = webobjs.Length;

				srvobjs = new Connectivity.Document.Objects.BOMSchemeItemNumber[l];

				for(int i=0;i<l;i++)
				{
					// We need to Rebuild Document object
					srvobjs[i] = new Connectivity.Document.Objects.BOMSchemeItemNumber
						(webobjs[i].Id,
						webobjs[i].ParentId,
						webobjs[i].ChildId,
						webobjs[i].SchemeId,
						webobjs[i].ItemNumber
						);
				}
			}


			return srvobjs;
		}

		public long Id
		{
			get
			{
				return m_id;
			}
		}

		public long ParentId
		{
			get
			{
				return m_parentId;
			}
		}

		public long ChildId
		{
			get
			{
				return m_childId;
			}
		}

		public long SchemeId
		{
			get
			{
				return m_schemeId;
			}
		}

		public int ItemNumber
		{
			get
			{
				return m_itemNumber;
			}
		}
	}
}
