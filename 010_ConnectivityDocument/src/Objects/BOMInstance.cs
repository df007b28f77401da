/*
 * Holds one read-only bill-of-materials link: its instance id, its parent and child ids, a
 * structure override, a quantity and a quantity override, all set by the constructor.
 */
namespace Connectivity.Document.Objects
{
	public class BOMInstance
	{
		private long m_instanceId = -1;
		private long m_parentId = -1; 
		private long m_childId = -1; 
		private BOMStructureOverrideEnum m_bomStructureOverride = BOMStructureOverrideEnum.Default;
		private int m_quantity = -1; 
		/// <summary>
		/// Unlike the whole-number quantity, the override is a double and can hold fractional
		/// amounts.
		/// </summary>
		private double m_quantityOverride;

		public enum BOMStructureOverrideEnum
		{
			/// <summary>
			/// Default is -1, which lies outside the numbered structure values 0 to 5.
			/// </summary>
			Default = -1, 
			Normal = 0,
			Purchased = 1,
			Inseperable = 2, 
			Phantom = 3, 
			Reference = 4,
			DynamicPhantom = 5
		}

		#region Constructors
		public BOMInstance(long instanceId, 
			long parentId, 
			long childId, 
			BOMStructureOverrideEnum bomStructureOverride, 
			int quantity, 
			double quantityOverride)
		{
			this.m_instanceId = instanceId; 
			this.m_parentId = parentId; 
			this.m_childId = childId; 
			this.m_bomStructureOverride = bomStructureOverride; 
			this.m_quantity = quantity; 
			this.m_quantityOverride = quantityOverride;
		}
		#endregion

		#region Properties
		public long InstanceId
		{
			get {return m_instanceId;}
		}
		public long ParentId
		{
			get{return m_parentId;}
		}

		public long ChildId
		{
			get{return m_childId;}
		}

		public BOMStructureOverrideEnum BOMStructureOverride
		{
			get{return m_bomStructureOverride;}
		}

		public int Quantity
		{
			get{return m_quantity;}
		}

		public double QuantityOverride
		{
			get{return m_quantityOverride;}
		}
		#endregion
	}
}
