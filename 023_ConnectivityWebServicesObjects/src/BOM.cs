/*
 * Maps a bill of materials between the server-side Connectivity.Document.Objects.BOM and an
 * XML-serializable web form made of nine parallel arrays. Set, and the constructor that calls it,
 * fill each array through the matching item type's static ToArray overload. ToServerBOM rebuilds a
 * server BOM through the opposite ToArray overloads. SetArray applies the same conversion to a
 * whole ArrayList of server BOMs. The web object keeps no other state, so the two directions only
 * meet through these arrays.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for BOM.
	/// </summary>
	[XmlType("BOM")]
	
	public class BOM
	{
		/// <summary>
		/// Each array field pairs XmlArray, which names the wrapping element, with XmlArrayItem,
		/// which names each entry inside it. The order of the two attributes makes no difference.
		/// </summary>
		[XmlArrayItem(ElementName="Comp")]
		[XmlArray(ElementName="CompArray")]
		
		public BOMComponent[] m_components;

		[XmlArray(ElementName="InstArray")]
		[XmlArrayItem(ElementName="Inst")]
		public BOMInstance[] m_instances;

		[XmlArray(ElementName="PropArray")]
		[XmlArrayItem(ElementName="Prop")]
		public BOMProperty[] m_properties;

		[XmlArray(ElementName="CompAttrArray")]
		[XmlArrayItem(ElementName="CompAttr")]
		public BOMComponentAttribute[] m_componentAttributes;

		[XmlArrayItem(ElementName="Schm")]
		[XmlArray(ElementName="SchmArray")]		
		
		public BOMScheme[] m_schemes;

		[XmlArray(ElementName="SchmOccArray")]
		[XmlArrayItem(ElementName="SchmOcc")]
		public BOMSchemeOccurrence[] m_schemeOccurrences;

		[XmlArray(ElementName="RefDsgArray")]
		[XmlArrayItem(ElementName="RefDsg")]
		public BOMReferenceDesignator[] m_referenceDesignators;
		
		[XmlArray(ElementName="RefDsgAttrArray")]
		[XmlArrayItem(ElementName="RefDsgAttr")]
		public BOMReferenceDesignatorAttribute[] m_referenceDesignatorAttributes;

		[XmlArrayItem(ElementName="CompRefDsg")]
		[XmlArray(ElementName="CompRefDsgArray")]		
		public BOMComponentReferenceDesignator[] m_componentReferenceDesignators;


		/// <summary>
		/// XmlSerializer needs a public parameterless constructor, so this one must stay; when the
		/// XML omits a wrapping element, the matching array stays null.
		/// </summary>
		public BOM()
		{
		}

		/// <summary>
		/// The arrays are stored exactly as passed: they are not copied and not checked, and any of
		/// them may be null.
		/// </summary>
		public BOM(BOMComponent[] components, BOMInstance[] instances, BOMProperty[] properties, 
			BOMComponentAttribute[] componentAttributes, 
			BOMScheme[] schemes,
			BOMSchemeOccurrence[] schemeOccurrences,BOMReferenceDesignator[] referenceDesignators,
			BOMReferenceDesignatorAttribute[] referenceDesignatorAttributes, BOMComponentReferenceDesignator[] componentReferenceDesignators)
		{
			this.m_components = components;
			this.m_instances = instances;
			this.m_properties = properties;
			this.m_componentAttributes = componentAttributes;
			this.m_schemes = schemes;
			this.m_schemeOccurrences = schemeOccurrences;
			this.m_referenceDesignators = referenceDesignators;
			this.m_referenceDesignatorAttributes = referenceDesignatorAttributes;
			this.m_componentReferenceDesignators = componentReferenceDesignators;
		}

		public BOM(Connectivity.Document.Objects.BOM srvobj)
		{
			Set(srvobj);
		}

		/// <summary>
		/// A null source throws XmlSerializeException before any field changes. Otherwise all nine
		/// fields are overwritten, each from its server collection, through the item type's
		/// ToArray.
		/// </summary>
		public void Set(Connectivity.Document.Objects.BOM srvobj)
		{
			if(srvobj == null)
			{
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOM));
			}
			
			this.m_components = BOMComponent.ToArray(srvobj.Components);
			this.m_instances = BOMInstance.ToArray(srvobj.Instances);
			this.m_properties = BOMProperty.ToArray(srvobj.Properties);
			this.m_componentAttributes = BOMComponentAttribute.ToArray(srvobj.ComponentAttributes);
			this.m_schemes = BOMScheme.ToArray(srvobj.Schemes);	
			this.m_schemeOccurrences= BOMSchemeOccurrence.ToArray(srvobj.SchemeOccurrences);	
			this.m_referenceDesignators= BOMReferenceDesignator.ToArray(srvobj.ReferenceDesignators);	
			this.m_referenceDesignatorAttributes= BOMReferenceDesignatorAttribute.ToArray(srvobj.ReferenceDesignatorAttributes);	
			this.m_componentReferenceDesignators= BOMComponentReferenceDesignator.ToArray(srvobj.ComponentReferenceDesignators);	
		}

		/// <summary>
		/// Converts this BOM object to Server Side BOM object
		/// </summary>
		/// <returns></returns>
		public Connectivity.Document.Objects.BOM ToServerBOM()
		{
			// Arguments follow the server constructor's parameter order. Every array is converted
			// back through the item type's web-to-server ToArray overload; for the overloads shown
			// here, a null or empty web array comes back as null.
			return new Connectivity.Document.Objects.BOM(
				
				BOMComponent.ToArray(this.m_components),
				BOMInstance.ToArray(this.m_instances),
				BOMProperty.ToArray(this.m_properties),
				BOMComponentAttribute.ToArray(this.m_componentAttributes),
				BOMScheme.ToArray(this.m_schemes),
				BOMSchemeOccurrence.ToArray(this.m_schemeOccurrences),
				BOMReferenceDesignator.ToArray(this.m_referenceDesignators),
				BOMReferenceDesignatorAttribute.ToArray(this.m_referenceDesignatorAttributes),
				BOMComponentReferenceDesignator.ToArray(this.m_componentReferenceDesignators)	


				);
		}


		/// <summary>
		/// The out array starts as null and stays null when the list is empty, so callers get null
		/// rather than a zero-length array. Null entries in the list become null slots at the same
		/// index; all other entries are converted with the Set constructor.
		/// </summary>
		public static void SetArray(out BOM[] bomArr, System.Collections.ArrayList bomArrList)
		{
			bomArr = null;

			// ArrayList.ToArray(Type) throws InvalidCastException if any element is not a server
			// BOM. A null list is not allowed here.
			Connectivity.Document.Objects.BOM[] tmpArr = (Connectivity.Document.Objects.BOM[]) bomArrList.ToArray
				(typeof(Connectivity.Document.Objects.BOM));


			if(tmpArr.Length > 0)
			{		
				bomArr = new BOM[tmpArr.Length];

				for(int i=0; i<tmpArr.Length; i++)
				{
					if(tmpArr[i] == null)
					{
						bomArr[i] = null;
					}
					else
					{
						bomArr[i] = new BOM(tmpArr[i]);
					}
				}
			}
		}

		/// <summary>
		/// These getters return the stored arrays themselves, so a caller who changes an element
		/// changes this object.
		/// </summary>
		public BOMComponent[] Components
		{
			get	{	return this.m_components;	}
		}

		public BOMInstance[] Instances
		{
			get	{	return this.m_instances;	}
		}

		public BOMProperty[] Properties
		{
			get	{	return this.m_properties;	}
		}

		public BOMComponentAttribute[] ComponentAttributes
		{
			get	{	return this.m_componentAttributes;	}
		}

		public BOMScheme[] Schemes
		{
			get	{	return this.m_schemes;	}
		}

		public BOMSchemeOccurrence[] SchemeOccurrences
		{
			get	{	return this.m_schemeOccurrences;	}
		}

		public BOMComponentReferenceDesignator[] ComponentReferenceDesignators
		{
			get	{	return this.m_componentReferenceDesignators;	}
		}

		public BOMReferenceDesignator[] ReferenceDesignators
		{
			get	{	return this.m_referenceDesignators;	}
		}

		public BOMReferenceDesignatorAttribute[] ReferenceDesignatorAttributes
		{
			get	{	return this.m_referenceDesignatorAttributes;	}
		}

	}
}
