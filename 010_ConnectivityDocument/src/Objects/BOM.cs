/*
 * Holds one bill of materials as nine parallel arrays: components, instances, properties,
 * component attributes, schemes, scheme occurrences, reference designators, reference-designator
 * attributes and component–designator links. The arrays relate through ids; for example, an
 * instance carries a component id and a parent instance id.
 */
namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Summary description for BOM.
	/// </summary>
	public class BOM
	{
		#region fields
		BOMComponent[] m_components;
		BOMInstance[] m_instances;
		BOMProperty[] m_properties;
		BOMComponentAttribute[] m_componentAttributes;
		BOMScheme[] m_schemes;
		BOMSchemeOccurrence[] m_schemeOccurrences;
		BOMReferenceDesignator[] m_referenceDesignators;
		BOMReferenceDesignatorAttribute[] m_referenceDesignatorAttributes;
		BOMComponentReferenceDesignator[] m_componentReferenceDesignators;

		#endregion

		#region Constructors
		/// <summary>
		/// Leaves every array null. Callers reading properties from a BOM built this way must
		/// handle null.
		/// </summary>
		public BOM(){}

		/// <summary>
		/// Stores the arrays as given, with no copy or check, so any argument may be null.
		/// </summary>
		public BOM(BOMComponent[] components, BOMInstance[] instances, BOMProperty[] properties, BOMComponentAttribute[] componentAttributes, 
			BOMScheme[] schemes, BOMSchemeOccurrence[] schemeOccurrences, BOMReferenceDesignator[] referenceDesignators, 
			BOMReferenceDesignatorAttribute[] referenceDesignatorAttributes, BOMComponentReferenceDesignator[] componentReferenceDesignators)
		{
			m_components=components;
			m_instances = instances;
			m_properties=properties;
			m_componentAttributes=componentAttributes;
			m_schemes=schemes;
			m_schemeOccurrences=schemeOccurrences;
			m_referenceDesignators=referenceDesignators;
			m_referenceDesignatorAttributes=referenceDesignatorAttributes;
			m_componentReferenceDesignators=componentReferenceDesignators;
		}

		#endregion

		#region public properties
		/// <summary>
		/// Each getter returns the stored array itself. Changing an element through it changes what
		/// this BOM holds.
		/// </summary>
		public BOMComponent[] Components 
		{
			get { return m_components; }
		}
		public BOMInstance[] Instances 
		{
			get { return m_instances; }
		}
		public BOMProperty[] Properties 
		{
			get { return m_properties; }
		}
		public BOMComponentAttribute[] ComponentAttributes 
		{
			get { return m_componentAttributes; }
		}
		public BOMScheme[] Schemes
		{
			get { return m_schemes; }
		}
		public BOMSchemeOccurrence[] SchemeOccurrences
		{
			get { return m_schemeOccurrences; }
		}
		public BOMReferenceDesignator[] ReferenceDesignators 
		{
			get { return m_referenceDesignators; }
		}
		public BOMReferenceDesignatorAttribute[] ReferenceDesignatorAttributes 
		{
			get { return m_referenceDesignatorAttributes; }
		}
		public BOMComponentReferenceDesignator[] ComponentReferenceDesignators 
		{
			get { return m_componentReferenceDesignators; }
		}
		#endregion
	}
}
