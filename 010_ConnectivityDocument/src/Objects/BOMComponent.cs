/*
 * Read-only record for one BOM component: its ids, cross-reference, name, type, base unit and
 * quantity, and structure kind. All values are fixed by the single constructor and exposed through
 * getters.
 */
namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Summary description for BOMComponent.
	/// </summary>
	public class BOMComponent
	{
		#region enums
		public enum XRefTypeEnum
		{
			Internal = 0,
			External = 1,
		}
		/// <summary>
		/// Numbering starts at 1, so default(ComponentTypeEnum), which is 0, is not a named member.
		/// </summary>
		public enum ComponentTypeEnum
		{
			Part = 1,
			Assembly = 2,
			Virtual = 3,
			Standard = 4,
		}
		/// <summary>
		/// Inseperable keeps this spelling. Any text parsed into this enum must use the same
		/// spelling.
		/// </summary>
		public enum BOMStructureEnum
		{
			Normal = 0,
			Purchased = 1,
			Inseperable = 2,
			Phantom = 3,
			Reference = 4,
			DynamicPhantom = 5,
		}
		#endregion

		#region fields
		/// <summary>
		/// The -1 initializers are overwritten by the only constructor, so an instance never shows
		/// them unless the caller passes -1.
		/// </summary>
		long m_compId = -1;
		string m_uniqueId;
		XRefTypeEnum m_xrefType;
		long m_xrefId = -1;
		string m_name;
		ComponentTypeEnum m_componentType;
		string m_baseUOM;
		double m_baseQty = -1;
		BOMStructureEnum m_bomStructure;

		#endregion

		#region Constructor

		/// <summary>
		/// Every field is assigned here and there are no setters, so a component cannot change
		/// after construction.
		/// </summary>
		public BOMComponent(long compId, string uniqueId, XRefTypeEnum xrefType, long xrefId, string name
			, ComponentTypeEnum componentType, string baseUOM, double baseQty, BOMStructureEnum bomStructure)
		{
			m_compId=compId;
			m_uniqueId=uniqueId;
			m_xrefType=xrefType;
			m_xrefId=xrefId;
			m_name=name;		
			m_componentType=componentType;
			m_baseUOM=baseUOM;
			m_baseQty=baseQty;
			m_bomStructure=bomStructure;
		}

		#endregion

		#region public properties

		public long CompId 
		{
			get { return m_compId; }
		}
		public string UniqueId 
		{
			get { return m_uniqueId; }
		}
		public XRefTypeEnum XRefType
		{
			get { return m_xrefType; }
		}
		public long XRefId 
		{
			get { return m_xrefId; }
		}
		public string Name 
		{
			get { return m_name; }
		}
		public ComponentTypeEnum ComponentType 
		{
			get { return m_componentType; }
		}
		public string BaseUOM 
		{
			get { return m_baseUOM; }
		}
		public double BaseQty 
		{
			get { return m_baseQty; }
		}
		public BOMStructureEnum BOMStructure 
		{
			get { return m_bomStructure; }
		}
		#endregion

	}
}
