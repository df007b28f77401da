/*
 * Converts scheme occurrences, the entries that place a component id at an order and depth under a
 * parent occurrence within a scheme, between the server type and an XML-attribute web type. Set
 * copies one server object, and the two ToArray overloads map arrays each way. Both overloads
 * return null for null or empty input. Detail ids are strings and pass through unchanged.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for BOMSchmOccur.
	/// </summary>
	[XmlType("BOMSchmOccur")]
	public class BOMSchemeOccurrence
	{
		/// <summary>
		/// Every numeric field defaults to -1, so missing attributes read back as -1; the detail id
		/// has no default and stays null.
		/// </summary>
		[XmlAttribute(AttributeName="Id")] public long m_id=-1;
		/// <summary>
		/// The scheme id is an int here and in SchemeId, while the other ids are long.
		/// </summary>
		[XmlAttribute(AttributeName="SchmId")] public int m_schmId=-1;
		[XmlAttribute(AttributeName="ParOccurId")] public long m_parentOccurenceId=-1;
		[XmlAttribute(AttributeName="CompId")] public long m_compId=-1;
		[XmlAttribute(AttributeName="Order")] public int m_order=-1;
		[XmlAttribute(AttributeName="DtlId")] public string m_detailId;
		[XmlAttribute(AttributeName="Depth")] public int m_depth=-1;


		public BOMSchemeOccurrence()
		{
		}

		public BOMSchemeOccurrence(long schemeOccurrenceId, 
			int schemeId, 
			long parentOccurrenceId, 
			long compId, 
			int order,
			string detailID,int depth)
		{
			this.m_id = schemeOccurrenceId;
			this.m_schmId = schemeId;
			this.m_parentOccurenceId = parentOccurrenceId;
			this.m_compId = compId;
			this.m_order = order;
			this.m_detailId = detailID;	
			this.m_depth=depth;	
		}
		public BOMSchemeOccurrence(Connectivity.Document.Objects.BOMSchemeOccurrence srvobj)
		{
			Set(srvobj);
		}

		/// <summary>
		/// This Set has no null guard, so a null source fails on its first field access rather than
		/// with XmlSerializeException.
		/// </summary>
		public void Set(Connectivity.Document.Objects.BOMSchemeOccurrence srvobj)
		{
			this.m_id = srvobj.SchemeOccurrenceId;
			this.m_schmId = srvobj.SchemeId;
			this.m_parentOccurenceId = srvobj.ParentOccurrenceId;
			this.m_compId = srvobj.CompId;
			this.m_order = srvobj.Order;
			this.m_detailId = srvobj.DetailId;
			this.m_depth=srvobj.Depth;
		}


		/// <summary>
		/// A null element in the server array reaches Set and fails there, which stops the whole
		/// conversion.
		/// </summary>
		public static BOMSchemeOccurrence[] ToArray(Connectivity.Document.Objects.BOMSchemeOccurrence[] srvobjs)
		{
			BOMSchemeOccurrence[] webobjs = null;

			if(srvobjs != null && srvobjs.Length > 0)
			{
				int l = srvobjs.Length;

				webobjs = new BOMSchemeOccurrence[l];

				for(int i=0;i<l;i++)
				{
					webobjs[i] = new BOMSchemeOccurrence(srvobjs[i]);
				}
			}

			return webobjs;
		}

		/// <summary>
		/// Null web elements are skipped and leave null at the same index in the server array.
		/// </summary>
		public static Connectivity.Document.Objects.BOMSchemeOccurrence[] ToArray(BOMSchemeOccurrence[] webobjs)
		{
            Connectivity.Document.Objects.BOMSchemeOccurrence[] srvobjs = null;

			if(webobjs != null && webobjs.Length > 0)
			{
				int l = webobjs.Length;

				srvobjs = new Connectivity.Document.Objects.BOMSchemeOccurrence[l];

				for(int i=0;i<l;i++)
				{
					// We need to Rebuild Document object
					if(webobjs[i] != null)
					{
						srvobjs[i] = new Connectivity.Document.Objects.BOMSchemeOccurrence
							(webobjs[i].Id,
							webobjs[i].SchemeId,
							webobjs[i].ParentOccurrenceId,
							webobjs[i].CompId,
							webobjs[i].Order,
							webobjs[i].DetailId,
							webobjs[i].Depth
							
							);
					}
				}
			}
			
			return srvobjs;
		}
		public long Id
		{
			get
			{
				return this.m_id;
			}
		}

		public int SchemeId
		{
			get
			{
				return this.m_schmId;
			}
		}
		public long ParentOccurrenceId
		{
			get
			{
				return this.m_parentOccurenceId;
			}
		}

		public long CompId
		{
			get
			{
				return this.m_compId;
			}
		}
		public int Order
		{
			get
			{
				return this.m_order;
			}
		}

		public string DetailId
		{
			get
			{
				return this.m_detailId;
			}
		}
		public int Depth
		{
			get
			{
				return this.m_depth;
			}
		}
	}
}
