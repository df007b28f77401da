/*
 * Converts reference designators, each an id plus tag, location and installation strings, between
 * the server type and an XML-attribute web type. Set copies one server object into the web fields.
 * The two static ToArray overloads convert whole arrays in either direction, and both return null
 * for a null or empty input.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for BOMRefDesig.
	/// </summary>
	[XmlType("BOMRefDesig")]
	public class BOMReferenceDesignator
	{
		/// <summary>
		/// The -1 default remains when the object is built empty, for example by XmlSerializer when
		/// the Id attribute is missing.
		/// </summary>
		[XmlAttribute(AttributeName="Id")] public long m_id=-1;
		[XmlAttribute(AttributeName="Tag")] public string m_tag;
		[XmlAttribute(AttributeName="Loc")] public string m_location;
		[XmlAttribute(AttributeName="Inst")] public string m_installation;

		public BOMReferenceDesignator()
		{
		}

		public BOMReferenceDesignator(long referenceDesignatorId, string tag, string location, string installation)
		{
			this.m_id = referenceDesignatorId;
			this.m_tag = tag;
			this.m_location = location;
			this.m_installation = installation;
		}
		public BOMReferenceDesignator(Connectivity.Document.Objects.BOMReferenceDesignator srvobj)
		{
			Set(srvobj);
		}

		/// <summary>
		/// A null source throws XmlSerializeException. The id is read from the server property
		/// spelled ReferenceDesignaotrId.
		/// </summary>
		public void Set(Connectivity.Document.Objects.BOMReferenceDesignator srvobj)
		{
			if(srvobj == null)
			{
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMReferenceDesignator));
			}

			this.m_id = srvobj.ReferenceDesignaotrId;
			this.m_tag = srvobj.Tag;
			this.m_location = srvobj.Location;
			this.m_installation = srvobj.Installation;
		}

		/// <summary>
		/// Elements are not checked here, so a null element makes Set throw and the whole
		/// conversion stops.
		/// </summary>
		public static BOMReferenceDesignator[] ToArray(Connectivity.Document.Objects.BOMReferenceDesignator[] srvobjs)
		{
			BOMReferenceDesignator[] webobjs = null;

			if(srvobjs != null && srvobjs.Length > 0)
			{
				int l = srvobjs.Length;

				webobjs = new BOMReferenceDesignator[l];

				for(int i=0;i<l;i++)
				{
					webobjs[i] = new BOMReferenceDesignator(srvobjs[i]);
				}
			}

			return webobjs;
		}
		/// <summary>
		/// Null web elements are skipped, which leaves a null at the same index in the server
		/// array; a 3-element input with a null in the middle gives [obj, null, obj].
		/// </summary>
		public static Connectivity.Document.Objects.BOMReferenceDesignator[] ToArray(BOMReferenceDesignator[] webobjs)
		{
            Connectivity.Document.Objects.BOMReferenceDesignator[] srvobjs = null;

			if(webobjs != null && webobjs.Length > 0)
			{
				int l = webobjs.Length;

				srvobjs = new Connectivity.Document.Objects.BOMReferenceDesignator[l];

				for(int i=0;i<l;i++)
				{
					// We need to Rebuild Document object
					if(webobjs[i] != null)
					{
						srvobjs[i] = new Connectivity.Document.Objects.BOMReferenceDesignator(
							webobjs[i].Id,
							webobjs[i].Tag,
							webobjs[i].Location,
							webobjs[i].Installation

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
		public string Tag
		{
			get
			{
				return this.m_tag;
			}
		}

		public string Location
		{
			get
			{
				return this.m_location;
			}
		}

		public string Installation
		{
			get
			{
				return this.m_installation;
			}
		}

	}
}
