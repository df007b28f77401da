/*
 * Converts bill-of-materials scheme settings between the server object and a web-service object
 * that XmlSerializer writes as attributes. Set copies the id, root component id and three flags,
 * and maps the scheme type by member name. The static ToArray overloads convert arrays in both
 * directions. The web-to-server overload reads values through the read-only properties.
 */
using Connectivity.Document.Objects;
using System;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: BOMScheme.
	/// </summary>
	[XmlType(TypeName = "BOMSchm")]
	public class BOMScheme
	{
		/// <summary>
		/// Both ids default to -1, which is kept when the matching attribute is missing from the
		/// XML.
		/// </summary>
		[XmlAttribute(AttributeName = "Id")]
		public long m_id = -1;

		[XmlAttribute(AttributeName = "SchmTyp")]
		public SchemeTypeEnum m_schemeType;

		[XmlAttribute(AttributeName = "RootCompId")]
		public long m_rootCompId = -1;

		[XmlAttribute(AttributeName = "InsepAsPrt")]
		public bool m_inseperableAsPart;

		[XmlAttribute(AttributeName = "InsepPrmtsPrch")]
		public bool m_inseperablePromotesPurchased;

		[XmlAttribute(AttributeName = "PrchAsPrt")]
		public bool m_purchasedAsPart;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public BOMScheme() 
		{
		}

		/// <summary>
		/// Constructor used when recreating the BOMScheme.
		/// </summary>
		public BOMScheme(
			int schemeId,
			SchemeTypeEnum schemeType,
			long rootCompId,
			bool inseperableAsPart,
			bool inseperablePromotesPurchased,
			bool purchasedAsPart
			) 
		{
			// The int scheme id is widened into the long field.
			m_id = schemeId;
			m_schemeType = schemeType;
			m_rootCompId = rootCompId;
			m_inseperableAsPart = inseperableAsPart;
			m_inseperablePromotesPurchased = inseperablePromotesPurchased;
			m_purchasedAsPart = purchasedAsPart;
		}
		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="srvobj"></param>
		public BOMScheme(Connectivity.Document.Objects.BOMScheme srvobj) 
		{
			Set(srvobj);
		}

		public void Set(Connectivity.Document.Objects.BOMScheme srvobj) 
		{
			// A null source throws. Server-to-web ToArray therefore cannot hold a null element.
			if (srvobj == null)
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMScheme));

			m_id				= srvobj.SchemeId	;
			m_rootCompId		= srvobj.RootCompId;
			m_inseperableAsPart	= srvobj.InseperableAsPart;
			m_inseperablePromotesPurchased=srvobj.InseperablePromotesPurchased;
			m_purchasedAsPart	= srvobj.PurchasedAsPart;
			// With no matching case, the field keeps its value. For a new object that is 0, which
			// is Structured.
			switch (srvobj.SchemeType) 
			{
				case 	Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum.PartsOnly:
					m_schemeType = BOMScheme.SchemeTypeEnum.PartsOnly;
					break;
				case 	Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum.Structured:
					m_schemeType = BOMScheme.SchemeTypeEnum.Structured;
					break;
			}
		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="srvobjs"></param>
		/// <returns></returns>
		static public BOMScheme[] ToArray(Connectivity.Document.Objects.BOMScheme[] srvobjs)
		{
			BOMScheme[] ret = null;

			// A null or empty input gives null rather than an empty array.
			if (srvobjs != null && srvobjs.Length > 0)
			{
				int iCount = srvobjs.Length;
				ret = new BOMScheme[iCount];
				for (int i=0; i < iCount; i++)
					ret[i] = new BOMScheme(srvobjs[i]);
			}
			return ret;
		}

		/// <summary>
		/// Convert an array of WebServices objects to an array of server-side objects
		/// </summary>
		/// <param name="webobjs"></param>
		/// <returns></returns>
		static public Connectivity.Document.Objects.BOMScheme[] ToArray(BOMScheme[] webobjs)
		{
			Connectivity.Document.Objects.BOMScheme[] ret = null;
			if (webobjs != null && webobjs.Length > 0)
			{
				int iCount = webobjs.Length;
				ret = new Connectivity.Document.Objects.BOMScheme[iCount];
				for (int i=0; i < iCount; i++)
				{
					// Null web entries stay null in the result at the same index.
					if (webobjs[i] != null)
					{
						// Structured is the fallback when no case matches the web scheme type.
						Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum schemeType = 
							Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum.Structured;
						switch (webobjs[i].SchemeType)
						{
							case BOMScheme.SchemeTypeEnum.PartsOnly: schemeType = Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum.PartsOnly; break;
							case BOMScheme.SchemeTypeEnum.Structured: schemeType = Connectivity.Document.Objects.BOMScheme.SchemeTypeEnum.Structured; break;
						}
						
						// Values are passed positionally through the properties, so their order
						// must follow the server constructor's parameters.
						ret[i] = new Connectivity.Document.Objects.BOMScheme(webobjs[i].Id,schemeType,webobjs[i].RootCompId,webobjs[i].InseperableAsPart,webobjs[i].InseperablePromotesPurchased,webobjs[i].PurchasedAsPart);
					}
				}
			}
			return ret;
		}


		public long Id
		{
			get{ return m_id; }
		}

		public Connectivity.Web.Services.Objects.BOMScheme.SchemeTypeEnum SchemeType
		{
			get{ return m_schemeType; }
		}

		public long RootCompId
		{
			get{ return m_rootCompId; }
		}
		
		
		public bool InseperableAsPart
		{
			get{ return m_inseperableAsPart; }
		}

		public bool InseperablePromotesPurchased
		{
			get{ return m_inseperablePromotesPurchased; }
		}

		public bool PurchasedAsPart
		{
			get{ return m_purchasedAsPart; }
		}

		public enum SchemeTypeEnum
		{
			/// <summary>
			/// Structured is 0, the enum default. An element deserialized without SchmTyp therefore
			/// reads as Structured.
			/// </summary>
			Structured = 0,
			PartsOnly = 1
		}
	}
}
