/*
 * Converts bill-of-materials component records between the server-side object and a flat
 * web-service object that XmlSerializer writes with short attribute names. Server data enters
 * through the converting constructor or Set, which copy the scalar fields and translate each enum
 * case by case by member name. The two static ToArray overloads convert whole arrays in each
 * direction. Web-to-server conversion reads the instance only through its read-only properties and
 * then calls the server constructor.
 */
using Connectivity.Document.Objects;
using System;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Express the web service layer schema object: BOMComponent.
	/// </summary>
	[XmlType(TypeName = "BOMComp")]
	public class BOMComponent
	{
		/// <summary>
		/// Public fields are what XmlSerializer writes, each as the attribute named here. The -1
		/// initializers stay in place whenever a deserialized element omits that attribute.
		/// </summary>
		[XmlAttribute(AttributeName = "Id")]
		public long m_id = -1;

		[XmlAttribute(AttributeName = "UniqueId")]
		public string m_uniqueId;

		/// <summary>
		/// XmlSerializer writes enum fields by member name. Renaming a member of the nested enums
		/// below therefore changes the XML that is produced and accepted.
		/// </summary>
		[XmlAttribute(AttributeName = "XRefTyp")]
		public XRefTypeEnum m_xrefType;

		[XmlAttribute(AttributeName = "XRefId")]
		public long m_xrefId = -1;

		[XmlAttribute(AttributeName = "Name")]
		public string m_name;

		[XmlAttribute(AttributeName = "CompTyp")]
		public ComponentTypeEnum m_componentType;

		[XmlAttribute(AttributeName = "BaseUOM")]
		public string m_baseUOM;

		/// <summary>
		/// -1 marks an unset quantity when BaseQty is absent from the XML, or when the object was
		/// built with the parameterless constructor.
		/// </summary>
		[XmlAttribute(AttributeName = "BaseQty")]
		public double m_baseQty = -1;

		[XmlAttribute(AttributeName = "BOMStruct")]
		public BOMStructureEnum m_bomStructure;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public BOMComponent() 
		{
		}

		/// <summary>
		/// Constructor used when recreating the BOMComponent
		/// </summary>
		public BOMComponent(
			long compId,
			string uniqueId,
			XRefTypeEnum xrefType,
			long xrefId,
			string name,
			ComponentTypeEnum componentType,
			string baseUOM,
			float baseQty,
			BOMStructureEnum bomStructure
			) 
		{
			// Values are copied as given, with no validation or null checks.
			m_id = compId;
			m_uniqueId = uniqueId;
			m_xrefType = xrefType;
			m_xrefId = xrefId;
			m_name = name;
			m_componentType = componentType;
			m_baseUOM = baseUOM;
			m_baseQty = baseQty;
			m_bomStructure = bomStructure;
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="srvobj"></param>
		public BOMComponent(Connectivity.Document.Objects.BOMComponent srvobj) 
		{
			Set(srvobj);
		}

		public void Set(Connectivity.Document.Objects.BOMComponent srvobj) 
		{
			// A null source throws instead of leaving defaults. As a result, server-to-web ToArray
			// fails on the first null element rather than leaving a gap.
			if (srvobj == null)
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMComponent));

			m_id		= srvobj.CompId	;
			m_uniqueId	= srvobj.UniqueId;
			m_xrefId	= srvobj.XRefId	;
			m_name		= srvobj.Name	;
			m_baseUOM	= srvobj.BaseUOM;
			m_baseQty	= srvobj.BaseQty;
			// Enums are matched by member name, not numeric value. A server value with no matching
			// case leaves the field unchanged. For a new object that means Internal here, and 0
			// for the component type, because Part starts at 1.
			switch (srvobj.XRefType) 
			{
				case 	Connectivity.Document.Objects.BOMComponent.XRefTypeEnum.Internal:m_xrefType = BOMComponent.XRefTypeEnum.Internal;break;
				case 	Connectivity.Document.Objects.BOMComponent.XRefTypeEnum.External:m_xrefType = BOMComponent.XRefTypeEnum.External;break;
			}
			switch (srvobj.ComponentType) 
			{
				case 	Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Assembly: m_componentType = BOMComponent.ComponentTypeEnum.Assembly; break;
				case 	Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Part: m_componentType = BOMComponent.ComponentTypeEnum.Part; break;
				case 	Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Virtual: m_componentType = BOMComponent.ComponentTypeEnum.Virtual; break;
				case 	Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Standard: m_componentType = BOMComponent.ComponentTypeEnum.Standard; break;
			}
			// Mapping by name matters here because the web enum orders Purchased before
			// Inseperable. A numeric cast would swap those two values.
			switch (srvobj.BOMStructure) 
			{
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Normal: m_bomStructure = BOMComponent.BOMStructureEnum.Normal; break;
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Inseperable: m_bomStructure = BOMComponent.BOMStructureEnum.Inseperable; break;
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Purchased: m_bomStructure = BOMComponent.BOMStructureEnum.Purchased; break;
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Phantom: m_bomStructure = BOMComponent.BOMStructureEnum.Phantom; break;
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Reference: m_bomStructure = BOMComponent.BOMStructureEnum.Reference; break;
				case 	Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.DynamicPhantom: m_bomStructure = BOMComponent.BOMStructureEnum.DynamicPhantom; break;
			}

		}

		/// <summary>
		/// Convert an array of server side object to an array of WebServices object.
		/// </summary>
		/// <param name="srvobjs"></param>
		/// <returns></returns>
		static public BOMComponent[] ToArray(Connectivity.Document.Objects.BOMComponent[] srvobjs)
		{
			BOMComponent[] ret = null;

			// A null or empty input yields null, not an empty array, so callers must check for
			// null.
			if (srvobjs != null && srvobjs.Length > 0)
			{
				int iCount = srvobjs.Length;
				ret = new BOMComponent[iCount];
				for (int i=0; i < iCount; i++)
					ret[i] = new BOMComponent(srvobjs[i]);
			}
			return ret;
		}

		/// <summary>
		/// Convert an array of WebServices objects to an array of server-side objects
		/// </summary>
		/// <param name="webobjs"></param>
		/// <returns></returns>
		static public Connectivity.Document.Objects.BOMComponent[] ToArray(BOMComponent[] webobjs)
		{
			Connectivity.Document.Objects.BOMComponent[] ret = null;
			if (webobjs != null && webobjs.Length > 0)
			{
				int iCount = webobjs.Length;
				ret = new Connectivity.Document.Objects.BOMComponent[iCount];
				for (int i=0; i < iCount; i++)
				{
					// A null web entry leaves a null slot at the same index, so indexes still line
					// up with the input.
					if (webobjs[i] != null)
					{
						// Part is the fallback when no case matches. For example, a component
						// deserialized without a CompTyp attribute has ComponentType 0, no case
						// matches it, and it becomes Part.
						Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum compType = 
							Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Part;
						switch (webobjs[i].ComponentType)
						{
							case BOMComponent.ComponentTypeEnum.Part: compType = Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Part; break;
							case BOMComponent.ComponentTypeEnum.Assembly: compType = Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Assembly; break;
							case BOMComponent.ComponentTypeEnum.Virtual: compType = Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Virtual; break;
							case BOMComponent.ComponentTypeEnum.Standard: compType = Connectivity.Document.Objects.BOMComponent.ComponentTypeEnum.Standard; break;
						}

						// Internal is the fallback when the web value matches neither case.
						Connectivity.Document.Objects.BOMComponent.XRefTypeEnum xrefType = 
							Connectivity.Document.Objects.BOMComponent.XRefTypeEnum.Internal;
						switch (webobjs[i].XRefType)
						{
							case BOMComponent.XRefTypeEnum.Internal: xrefType = Connectivity.Document.Objects.BOMComponent.XRefTypeEnum.Internal; break;
							case BOMComponent.XRefTypeEnum.External: xrefType = Connectivity.Document.Objects.BOMComponent.XRefTypeEnum.External; break;
						}
						
						// Normal is the fallback when the web structure value matches no case.
						Connectivity.Document.Objects.BOMComponent.BOMStructureEnum structEnum = 
							Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Normal;
						switch (webobjs[i].BOMStructure)
						{
							case BOMComponent.BOMStructureEnum.Normal: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Normal; break;
							case BOMComponent.BOMStructureEnum.Inseperable: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Inseperable; break;
							case BOMComponent.BOMStructureEnum.Purchased: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Purchased; break;
							case BOMComponent.BOMStructureEnum.Phantom: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Phantom; break;
							case BOMComponent.BOMStructureEnum.Reference: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.Reference; break;
							case BOMComponent.BOMStructureEnum.DynamicPhantom: structEnum = Connectivity.Document.Objects.BOMComponent.BOMStructureEnum.DynamicPhantom; break;
						}
						// Scalar values are taken through the read-only properties and passed
						// positionally. The argument order must match the server constructor's
						// parameter order.
						ret[i] = new Connectivity.Document.Objects.BOMComponent(webobjs[i].CompId, webobjs[i].UniqueId, xrefType, webobjs[i].XRefId, webobjs[i].Name,compType,webobjs[i].BaseUOM,webobjs[i].BaseQty,structEnum);
					}
				}
			}
			return ret;
		}


		/// <summary>
		/// The properties below are read-only. Values change only through the public fields, the
		/// constructors or Set.
		/// </summary>
		public long CompId
		{
			get{ return m_id; }
		}

		public string UniqueId
		{
			get{ return m_uniqueId; }
		}

		public Connectivity.Web.Services.Objects.BOMComponent.XRefTypeEnum XRefType
		{
			get{ return m_xrefType; }
		}

		public long XRefId
		{
			get{ return m_xrefId; }
		}

		public string Name
		{
			get{ return m_name; }
		}

		public Connectivity.Web.Services.Objects.BOMComponent.ComponentTypeEnum ComponentType
		{
			get{ return m_componentType; }
		}

		public string BaseUOM
		{
			get{ return m_baseUOM; }
		}

		public double BaseQty
		{
			get{ return m_baseQty; }
		}

		public Connectivity.Web.Services.Objects.BOMComponent.BOMStructureEnum BOMStructure
		{
			get{ return m_bomStructure; }
		}

		/// <summary>
		/// Numeric values here are implicit (Normal 0 through DynamicPhantom 5). The converters
		/// never depend on them.
		/// </summary>
		public enum BOMStructureEnum
		{
			Normal,
			Purchased,
			Inseperable,
			Phantom,
			Reference,
			DynamicPhantom
		}

		public enum ComponentTypeEnum
		{
			/// <summary>
			/// Numbering starts at 1, so a default 0 names no member.
			/// </summary>
			Part = 1,
			Assembly = 2,
			Virtual = 3,
			Standard = 4
		}

		public enum XRefTypeEnum
		{
			Internal,
			External
		}
	}
}
