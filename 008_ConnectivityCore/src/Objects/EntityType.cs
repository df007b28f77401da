/*
 * Immutable description of an entity type: its id, name, system flag and owning EntityClass, all
 * fixed in the constructor.
 */
namespace Connectivity.Core.Objects
{
	public class EntityType
	{
		private long m_typeId;
		private string m_typeName;
		private bool m_isSystem;
		private EntityClass m_entityClass;


		public EntityType(long typeId, string typeName, bool isSystem, EntityClass entityClass)
		{
			this.m_typeId = typeId;		
			this.m_typeName = typeName;
			this.m_isSystem = isSystem;
			this.m_entityClass = entityClass;
		}


		#region Properties
		
		/// <summary>
		/// The constructor does not check the id, so an instance can carry the DefaultId value of
		/// -1.
		/// </summary>
		public long Id
		{
			get
			{
				return this.m_typeId;
			}
		}


		// - (DefaultId indicates no type)
		public static long DefaultId
		{
			get
			{
				return -1;
			}
		}


		public string Name
		{
			get
			{
				return this.m_typeName;
			}
		}


		public bool IsSystem
		{
			get
			{
				return this.m_isSystem;
			}
		}


		public EntityClass EntityClass
		{
			get
			{
				return this.m_entityClass;
			}
		}
		#endregion
	}
}
