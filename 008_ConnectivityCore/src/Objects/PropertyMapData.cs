/*
 * Carries one property mapping record: the property definition, entity class, source, data type,
 * join record id and column. Two records are equal only when all six fields match.
 */
namespace Connectivity.Core.Objects
{
	public class PropertyMapData
	{
		public long PropertyDefID;
		public EntityClass EntityClassId;
		public PropertyDefSource PropertySource;
		public string DataType;
		public long KnowledgeId;
		public string PropertyColumn;

		public PropertyMapData()
		{
		
		}

		public PropertyMapData(long propertyDefID, EntityClass entityClassId, PropertyDefSource source, string dataType, long knowledgeId, string propertyColumn)
		{
			this.PropertyDefID = propertyDefID;
			this.EntityClassId = entityClassId;
			this.PropertySource = source;
			this.DataType = dataType;
			this.KnowledgeId = knowledgeId;
			this.PropertyColumn = propertyColumn;
		}

		public override bool Equals(object obj)
		{
			PropertyMapData item = obj as PropertyMapData;
			if (item == null)
				return false;
			else
				return ((item.PropertyDefID == this.PropertyDefID) &&
						(item.EntityClassId == this.EntityClassId) &&
						(item.PropertySource == this.PropertySource) &&
						(item.DataType == this.DataType) &&
						(item.KnowledgeId == this.KnowledgeId) &&
						(item.PropertyColumn == this.PropertyColumn));
		}

		/// <summary>
		/// Hashes PropertyDefID alone. Equals requires that field to match, so equal records always
		/// share a hash, while records that differ only elsewhere collide but still compare
		/// unequal.
		/// </summary>
		public override int GetHashCode()
		{
			return this.PropertyDefID.GetHashCode();
		}

	}
}
