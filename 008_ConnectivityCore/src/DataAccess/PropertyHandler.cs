/*
 * Collects the pieces of a SQL query that reads or searches entity properties: output columns in
 * m_properties, joined tables in m_knowledgeData, WHERE conditions in m_conditions and identifier
 * tables in m_auxTables. Get and Search pass property definition ids or search conditions through
 * the subclass's Filter overloads, and they call GetProperties or FindProperties only when
 * something survives. The caller then reads the collected lists to compose SQL and hands that SQL
 * to BuildResultSet. BuildResultSet relies on Get or Search having set m_resultSetBuilder first.
 * Each subclass covers one kind of property or search rule.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace Connectivity.Core.DataAccess
{
	using Connectivity.Core.Database;
	using Connectivity.Core.Exceptions;
	using Connectivity.Core.Security;
	using Connectivity.Core.Util;

	using Objects;


	/// <summary>
	/// Base for handlers that each add their own share of tables, columns and conditions to one
	/// query. State accumulates across calls on the same instance and is never cleared here.
	/// </summary>
	public abstract class PropertyHandler
	{
		/// <summary>
		/// PropertyInstanceBuilder when set by a GetProperties override, SearchItemBuilder when set
		/// by Search. BuildResultSet reads whichever was set last.
		/// </summary>
		protected Builder m_resultSetBuilder;
		protected List<PropertyData> m_properties = new List<PropertyData>();
		/// <summary>
		/// Tables joined into the query, in order of addition. SourceTables and DependentTables
		/// split this queue by whether a join column is set.
		/// </summary>
		protected Queue<KnowledgeData> m_knowledgeData = new Queue<KnowledgeData>();
		protected List<SearchData> m_conditions = new List<SearchData>();
		protected List<AuxiliaryTable> m_auxTables = new List<AuxiliaryTable>();
		/// <summary>
		/// True by default. NonIntrinsicHandler.FindProperties sets it to false.
		/// </summary>
		protected bool m_filterDuplicates = true;

		/// <summary>
		/// Pre-incremented per identifier table, so this instance numbers its tables 1, 2, 3 and so
		/// on.
		/// </summary>
		private long auxTableId;
		protected Tables Table;


		protected PropertyHandler(Tables tables)
		{
			Table = tables;
		}

		/// <summary>
		/// An id missing from the property map yields null, and that counts as not intrinsic.
		/// </summary>
		protected bool IsIdIntrinsic(long id)
		{
			PropertyMapData pmData = Table.PropertyMap.Select(id);
			return pmData!=null && pmData.PropertySource == PropertyDefSource.System;
		}

		/// <summary>
		/// Records that the column tableAlias.columnName must be limited to the given identifiers.
		/// The list is kept by reference, not copied.
		/// </summary>
		protected void MakeIdentifierTable(List<long> identifiers, string tableAlias, string columnName, bool audit)
		{
			IdentifierTable idTable = new IdentifierTable(++auxTableId, audit);
			idTable.Identifiers = identifiers;
			idTable.SourceTableAlias = tableAlias;
			idTable.SourceColumn = columnName;
			m_auxTables.Add(idTable);
		}

		protected void MakeIdentifierTable(List<long> identifiers, string tableAlias, string columnName)
		{
			MakeIdentifierTable(identifiers, tableAlias, columnName, false);
		}

		/// <summary>
		/// Filter(long) chooses property definition ids for Get. Filter(SearchCondition) chooses
		/// conditions for Search, and Search calls it with null to ask whether the handler runs
		/// when there are no conditions.
		/// </summary>
		protected abstract bool Filter(long propertyDefinitionId);
		protected abstract bool Filter(SearchCondition searchCondition);

		protected abstract void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClassId);
		protected abstract void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds);

		public bool FilterDuplicates
		{
			get { return m_filterDuplicates; }
			set { m_filterDuplicates = value; }
		}

		/// <summary>
		/// A subset of SQL data types that indicates range of "ALL Properties" properties
		/// </summary>
		protected String[] AnySearchDataTypeFilter
		{
			get
			{
                // A new array is built on each access, holding lower-cased enum names such as
                // "bit" and "bigint". IntrinsicHandler uses it to select properties and
                // NonIntrinsicHandler uses it to exclude them.
                return new String[] { 
						System.Data.SqlDbType.Bit.ToString().ToLower(), 
						System.Data.SqlDbType.DateTime.ToString().ToLower(), 
						System.Data.SqlDbType.BigInt.ToString().ToLower(), 
						System.Data.SqlDbType.Decimal.ToString().ToLower(), 
						System.Data.SqlDbType.Float.ToString().ToLower(), 
						System.Data.SqlDbType.Int.ToString().ToLower(), 
						System.Data.SqlDbType.Real.ToString().ToLower(), 
						System.Data.SqlDbType.SmallInt.ToString().ToLower(), 
						System.Data.SqlDbType.TinyInt.ToString().ToLower() } as String[];
			}
		}

		public List<PropertyData> PropertyList
		{
			get { return m_properties; }
		}

		public Queue<KnowledgeData> SourceTables
		{
			get
			{
				// Tables with no join column act as roots of the join. A fresh queue is returned,
				// so enqueuing into it leaves m_knowledgeData unchanged.
				Queue<KnowledgeData> result = new Queue<KnowledgeData>();
				foreach ( KnowledgeData kdItem in m_knowledgeData )
					if ( kdItem.JoinColumn == null || kdItem.JoinColumn.Length == 0 )
						result.Enqueue(kdItem);
				return result;
			}
		}

		public Queue<KnowledgeData> DependentTables
		{
			get
			{
				// Tables with a non-empty join column, in their original order.
				Queue<KnowledgeData> result = new Queue<KnowledgeData>();
				foreach ( KnowledgeData kdItem in m_knowledgeData )
					if ( kdItem.JoinColumn != null && kdItem.JoinColumn.Length > 0 )
						result.Enqueue(kdItem);
				return result;
			}
		}

		public List<SearchData> Conditions
		{
			get { return m_conditions; }
		}

		public List<AuxiliaryTable> AuxiliaryTables
		{
			get { return m_auxTables; }
		}

		/// <summary>
		/// Example: ids {5, 7} where Filter accepts only 7 call GetProperties with [7] and return
		/// true. If no id is accepted, nothing is added and false is returned.
		/// </summary>
		public bool Get(long[] entityIds, long[] propertyDefinitionIds, EntityClass entityClass)
		{
			List<long> idList = new List<long>();
			foreach ( long id in propertyDefinitionIds )
				if ( Filter(id) )
					idList.Add(id);
			if ( idList.Count == 0 ) return false;
			GetProperties(new List<long>(entityIds), idList, entityClass);
			return true;
		}

		public bool Search(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			// The builder is set before filtering, so it changes even when false is returned.
			m_resultSetBuilder = new SearchItemBuilder();

			List<SearchCondition> actualSearches = new List<SearchCondition>();
			// With conditions present, each one is filtered. With none, Filter(null) decides: a
			// handler that accepts null skips the block and runs FindProperties with an empty
			// list, and any other handler returns false. Of these handlers only SearchRulesHandler
			// accepts null.
			if ( searchConditions.Count != 0 || !Filter(null) )
			{
				foreach ( SearchCondition condition in searchConditions )
					if ( Filter(condition) )
						actualSearches.Add(condition);
				if ( actualSearches.Count == 0 ) return false;
			}

			FindProperties(actualSearches, entityClassId, latestOnly, locationIds, entityIds);
			return true;
		}

		public ArrayList BuildResultSet(string SQL)
		{
			// Null or empty SQL returns an empty list without running anything or touching the
			// builder.
			if ( SQL == null || SQL.Length == 0 ) return new ArrayList();
			Director director = new Director(SQL);
			director.AddResultSetBuilder(m_resultSetBuilder);
			director.Execute();
			return m_resultSetBuilder.Array;
		}
	}


	/// <summary>
	/// Handles properties whose map entry has a System source. Their values come from columns of
	/// knowledge tables rather than from the generic property tables.
	/// </summary>
	public class IntrinsicHandler : PropertyHandler
	{
		public IntrinsicHandler(Tables tables) : base(tables)
		{}

		protected override bool Filter(long propertyDefinitionId)
		{
			return IsIdIntrinsic(propertyDefinitionId);
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			// All-property searches are accepted whatever their definition id. Other searches are
			// accepted only when their id is intrinsic.
			return searchCondition!=null && ( searchCondition.IsAllPropertySearch()
				|| Filter(searchCondition.PropertyDefinitionId) );
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
			// The first output column is the root table's EntityId. The audited identifier table
			// then restricts that same column to the requested entities.
			m_resultSetBuilder = new PropertyInstanceBuilder();
			string joinTableAlias = Table.Knowledge.RootTable.JoinTableAlias;
			string column = "EntityId";

			m_properties.Add(new PropertyData(new string[] { joinTableAlias + "." + column }));
			foreach ( long propDefId in propertyDefinitionIds )
				AddProperty(propDefId, entityClass, null);

			MakeIdentifierTable(entityIds, joinTableAlias, column, true);
		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			// Every search result starts with the root table's EntityId column.
			m_properties.Add(new PropertyData(
				new string[] { Table.Knowledge.RootTable.JoinTableAlias + ".EntityId" }));

			foreach ( SearchCondition searchCondition in searchConditions )
			{
				long propertyDefinitionId = searchCondition.PropertyDefinitionId;
				if ( searchCondition.IsAllPropertySearch() )
				{
					// An all-property search expands to one condition for each intrinsic property
					// of the entity class whose data type is in AnySearchDataTypeFilter.
					List<long> intrinsicProps = Table.PropertyMap.Select(entityClassId, AnySearchDataTypeFilter);
					// This changes the caller's condition object, which is shared by every
					// expanded property.
					searchCondition.CombineType = SearchCondition.CombiningOption.Optional;
					intrinsicProps.ForEach(delegate(long id){AddProperty(id, entityClassId, searchCondition);});
				}
				else
				{
					AddProperty(propertyDefinitionId, entityClassId, searchCondition);
				}
			}
		}

		/// <summary>
		/// With a null condition a property becomes output columns; otherwise it becomes a search
		/// condition on the property's first column.
		/// </summary>
		private void AddProperty(long propertyDefinitionId, EntityClass entityClass, SearchCondition searchCondition)
		{
			PropertyMapData pmData = Table.PropertyMap.Select(propertyDefinitionId);
			// Properties mapped to another entity class are skipped silently. The map entry is
			// assumed to exist here.
			if ( pmData.EntityClassId != entityClass ) return;

			string joinTableAlias = Table.Knowledge.Select(pmData.KnowledgeId, m_knowledgeData, null);
			// PropertyColumn may list several comma-separated columns. Example: "A,B" outputs (id,
			// quoted data type, alias.A) and then a second entry holding just "B".
			List<string> propCols = new List<string>(pmData.PropertyColumn.Split(','));

			if ( searchCondition == null )
			{
				m_properties.Add(new PropertyData(
					propertyDefinitionId.ToString(),
					"'" + pmData.DataType + "'",
					joinTableAlias + "." + propCols[0]));

				if ( propCols.Count > 1 )
				{
					propCols.RemoveAt(0);
					m_properties.Add(new PropertyData(propCols.ToArray()));
				}
			}
			else
			{
				// Only the first mapped column is compared in a search.
				m_conditions.Add(new SearchData(joinTableAlias + "." + propCols[0],
					pmData.DataType, searchCondition));
			}
		}
	}


	/// <summary>
	/// Handles ordinary properties stored as rows in the Property table, joined to PropertyDef.
	/// </summary>
	public class NonIntrinsicHandler : PropertyHandler
	{
		protected KnowledgeData RootPropertyTable;
		private KnowledgeData PropertyTable;

		public NonIntrinsicHandler(Tables tables) : base(tables)
		{
			// PropertyDef is the root, and Property is left-outer-joined on PropertyDefID, so
			// definitions without values still produce rows.
			RootPropertyTable = Table.Knowledge.Add("PropertyDef", null, 0, null);
			PropertyTable = Table.Knowledge.Add("Property", "PropertyDefID",
					RootPropertyTable.Identifier,
					"PropertyDefID", KnowledgeData.JoinType.LeftOuter);
		}

		protected override bool Filter(long propertyDefinitionId)
		{
			// Rejects intrinsic ids and property group ids, which are left to IntrinsicHandler and
			// PropertyGroupHandler.
			return !IsIdIntrinsic(propertyDefinitionId)
				&& !Table.PropertyGroup.IsPropertyGroupId(propertyDefinitionId);
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			// NText and Image values, compared case-insensitively, are rejected here and accepted
			// by BigPropertyHandler.
			return searchCondition!=null && Filter(searchCondition.PropertyDefinitionId)
				&& String.Compare(searchCondition.ValueType, System.Data.SqlDbType.NText.ToString(), true) != 0
				&& String.Compare(searchCondition.ValueType, System.Data.SqlDbType.Image.ToString(), true) != 0;
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
			m_resultSetBuilder = new PropertyInstanceBuilder();
			// Outputs Property.Value as the value column for the requested entities. The
			// identifier table then restricts PropertyDef to the requested definitions.
			MakeTables(PropertyTable.Identifier,
				PropertyTable.JoinTableAlias + ".Value",
				null, entityIds);
			MakeIdentifierTable(propertyDefinitionIds,
				RootPropertyTable.JoinTableAlias, "PropertyDefID");

		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
				bool latestOnly, long[] locationIds, long[] entityIds)
		{
			m_filterDuplicates = false;

			foreach ( SearchCondition searchCondition in searchConditions )
			{
				// For a single-property search the source is the Property table itself.
				String query = PropertyTable.JoinTable;
				if ( searchCondition.IsAllPropertySearch() )
				{
					// For an all-property search the source becomes Property joined to
					// PropertyDef, keeping only definitions whose DataType is not in
					// AnySearchDataTypeFilter.
					query += String.Format(" AS {2} INNER JOIN {0} AS {1} ON {1}.PropertyDefID={2}.PropertyDefID AND {1}.DataType NOT IN ({3})",
						RootPropertyTable.JoinTable, RootPropertyTable.JoinTableAlias, PropertyTable.JoinTableAlias, 
						DataTypeFilterList());
				}

				MakeSearchTables(query, "Value", System.Data.SqlDbType.Variant, searchCondition);
			}
		}

		private string DataTypeFilterList()
		{
			// Each entry is added with a leading comma, and Substring(1) drops the first one.
			// Example: bit then datetime gives "'bit','datetime'". The filter list is never empty,
			// so there is always a comma to drop.
			string result = String.Empty;
			foreach ( String dataType in AnySearchDataTypeFilter )
				result += ",'"+dataType+"'";
			return result.Substring(1);
		}

		/// <summary>
		/// Adds three output entries: entity id, then (definition id, data type, value column),
		/// then any extra columns. It also restricts the root table's EntityId to entityIds through
		/// an audited identifier table.
		/// </summary>
		protected void MakeTables(long rootTableId, string valueColumn, string[] additionalColumns,
				List<long> entityIds)
		{
			string joinTableAlias = Table.Knowledge.Select(rootTableId, m_knowledgeData, null);

			// property table
			m_properties.Add(new PropertyData(new string[] { joinTableAlias + ".EntityId" }));
			m_properties.Add(new PropertyData(
				RootPropertyTable.JoinTableAlias + ".PropertyDefID",
				RootPropertyTable.JoinTableAlias + ".DataType",
				valueColumn));

			if ( additionalColumns != null )
				m_properties.Add(new PropertyData(additionalColumns));

			MakeIdentifierTable(entityIds, joinTableAlias, "EntityId", true);
		}

		protected void MakeSearchTables(string table, string column, SqlDbType columnType, SearchCondition searchCondition)
		{
			// Add the root table to the query
			KnowledgeData rootTable = Table.Knowledge.RootTable;
			// The root table is added on every call, once per search condition.
			m_knowledgeData.Enqueue(rootTable);
			string joinTableAlias = rootTable.JoinTableAlias;

			m_properties.Add(
				new PropertyData(new string[] { joinTableAlias + ".EntityId" }));

			// if it is all property search, then we must make the expression automatically
			if ( searchCondition.IsAllPropertySearch() )
			{
				// An all-property search becomes a single condition tested through a subquery. {0}
				// is left in the template for the condition's expression.
				searchCondition.CombineType = SearchCondition.CombiningOption.Optional;
				SearchData all = new SearchData(column, columnType, searchCondition);
				all.SearchSQLTemplate =joinTableAlias + ".EntityId"
						+ " IN (SELECT EntityID FROM " + table + " WHERE ({0}))";

				m_conditions.Add(all);
				return;
			}

			SearchCondition.PropertySearchType searchType = searchCondition.PropSearchType;

			// Search types other than single-property add nothing beyond the root table and its
			// EntityId column.
			if ( searchType == SearchCondition.PropertySearchType.SingleProperty )
			{
				KnowledgeData searchTable = null;
				SearchCondition.SearchOperatorEnum operation = (SearchCondition.SearchOperatorEnum) searchCondition.SearchOperator;
				// IsEmpty needs entities that have no value, so it left-outer-joins a derived
				// table already narrowed to the one definition. No PropertyDefId condition is
				// added, because that would drop the unmatched rows.
				if ( operation == SearchCondition.SearchOperatorEnum.IsEmpty )
				{
					// Left outer join (table from identifier to the column)
					searchTable = Table.Knowledge.Make(
						String.Format("SELECT EntityId,PropertyDefId,{1} FROM {0} WHERE PropertyDefId={2}",
							table, column, searchCondition.PropertyDefinitionId), "EntityId",
					rootTable.Identifier, "EntityId",
					KnowledgeData.JoinType.LeftOuter);
					// No condition setting, only the identity in the ON clause
				}
				else
				{
					// Inner join (table from identifier to the column)
					searchTable = Table.Knowledge.Make(table,
						"EntityId", rootTable.Identifier, "EntityId");

					// Add the condition that is selecting the specific property definition
					m_conditions.Add(new SearchData(searchTable.JoinTableAlias + ".PropertyDefId",
						System.Data.SqlDbType.BigInt, new SearchCondition(0, null, null,
							System.Data.SqlDbType.NVarChar.ToString(), (long)SearchCondition.SearchOperatorEnum.EqualsOperator,
							searchCondition.PropertyDefinitionId.ToString(),
							SearchCondition.PropertySearchType.SingleProperty)));
				}
				// The search table is queued after the root table it joins to.
				m_knowledgeData.Enqueue(searchTable);

				// Add the wanted condition
				m_conditions.Add(new SearchData(searchTable.JoinTableAlias + "." + column,
					columnType, searchCondition));
			}
		}
	}


	/// <summary>
	/// Handles NText and Image properties stored in BigProperty. It inherits the id filter of
	/// NonIntrinsicHandler.
	/// </summary>
	public class BigPropertyHandler : NonIntrinsicHandler
	{
		private KnowledgeData BigPropertyTable;

        public BigPropertyHandler(Tables tables) : base (tables) 
		{
			// BigProperty is left-outer-joined to PropertyDef in the same way as Property.
			BigPropertyTable = Table.Knowledge.Add("BigProperty", "PropertyDefID",
					RootPropertyTable.Identifier, "PropertyDefID", KnowledgeData.JoinType.LeftOuter);
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			if ( searchCondition == null ) // This class cannot handle "any" query
				return false;

			bool isText = String.Compare(searchCondition.ValueType, System.Data.SqlDbType.NText.ToString(), true) == 0;
			bool isImage = String.Compare(searchCondition.ValueType, System.Data.SqlDbType.Image.ToString(), true) == 0;
			if ( ! ( isText || isImage ) ) return false;

			// Text may be searched across all properties, but an image may only be searched as a
			// single property.
			if ( searchCondition.IsAllPropertySearch() )
				if ( isImage ) return false; //Do not allow searching in images

			return true;
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
			m_resultSetBuilder = new PropertyInstanceBuilder();
			// TextProp serves as the value column, and ImageProp and ImageCompressed follow as
			// extra columns. Unlike the base handler, FilterDuplicates is left as it is.
			MakeTables(BigPropertyTable.Identifier,
				BigPropertyTable.JoinTableAlias + ".TextProp",
				new string[] {
					BigPropertyTable.JoinTableAlias + ".ImageProp",
					BigPropertyTable.JoinTableAlias + ".ImageCompressed"
				}, entityIds);
			MakeIdentifierTable(propertyDefinitionIds,
				RootPropertyTable.JoinTableAlias, "PropertyDefID");
		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			foreach ( SearchCondition searchCondition in searchConditions )
			{
				bool isImage = String.Compare(searchCondition.ValueType, System.Data.SqlDbType.Image.ToString(), true) == 0;
				String column = isImage ? "ImageProp" : "TextProp";
				// Image conditions search ImageProp as Image, and all other conditions search
				// TextProp as NText.
				SqlDbType type = (SqlDbType)(isImage ? (int)SqlDbType.Image : (int)SqlDbType.NText);

				MakeSearchTables(BigPropertyTable.JoinTable, column, type, searchCondition);
			}
		}
	}


	/// <summary>
	/// Treats a property group id as one virtual property, resolved through PropertyGroupLink to
	/// whichever linked definition has the best priority.
	/// </summary>
	public class PropertyGroupHandler : PropertyHandler
	{
		private KnowledgeData RootPropertyTable, PropertyDefTable;

		public PropertyGroupHandler(Tables tables) : base (tables)
		{
			// Property is the root here and PropertyDef joins to it on PropertyDefID.
			RootPropertyTable = Table.Knowledge.Add("Property", null, 0, null);
			PropertyDefTable = Table.Knowledge.Add("PropertyDef", "PropertyDefID",
					RootPropertyTable.Identifier, "PropertyDefID");
		}


		protected override bool Filter(long propertyDefinitionId)
		{
			return Table.PropertyGroup.IsPropertyGroupId(propertyDefinitionId);
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			// Only single-property searches on group ids are accepted.
			return searchCondition!=null
					&& Filter(searchCondition.PropertyDefinitionId)
					&& searchCondition.PropSearchType == SearchCondition.PropertySearchType.SingleProperty;
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
			m_resultSetBuilder = new PropertyInstanceBuilder();

			String entityIdTable = Table.Knowledge.Select(
				RootPropertyTable.Identifier, m_knowledgeData, null);
			String entityIdColumn = "EntityId";

			String dataDefTable = Table.Knowledge.Select(
				PropertyDefTable.Identifier, m_knowledgeData, null);

			// Setup the group table table
			String groupIdsSql = string.Format("SELECT PropertyGroupID,PropertyDefID,Priority FROM PropertyGroupLink WHERE PropertyGroupID IN ({0})",
				DataUtils.ArrayToCommaDelimitedString(propertyDefinitionIds.ToArray()));
			// Narrows the joined Property rows to definitions linked to the requested groups,
			// carrying each link's group id and priority.
			KnowledgeData groupTable = Table.Knowledge.Make(groupIdsSql,
				"PropertyDefID", RootPropertyTable.Identifier,
				"PropertyDefID");
			m_knowledgeData.Enqueue(groupTable);
			string groupTableName = groupTable.JoinTableAlias;

			// Finds, for each entity and group, the lowest priority value among linked definitions
			// that have a Property row.
			KnowledgeData rootTable = Table.Knowledge.Make("SELECT p.EntityID,pgl.PropertyGroupID, MIN(pgl.Priority) AS Priority FROM Property p INNER JOIN PropertyGroupLink pgl ON pgl.PropertyDefID=p.PropertyDefID GROUP BY EntityID,PropertyGroupID",
				"EntityID", RootPropertyTable.Identifier, "EntityID");
			// When the aggregate has no column pairs yet, group id and priority become extra join
			// columns. The join then keeps only the link with that minimum priority. Example: an
			// entity with links at priority 1 (def A) and 2 (def B) outputs only def A's value.
			if ( rootTable.ColumnPairs.Count == 0 )
			{
				rootTable.AddAdditionalJoinColumn("PropertyGroupID", groupTableName + ".PropertyGroupID");
				rootTable.AddAdditionalJoinColumn("Priority", groupTableName + ".Priority");
			}
			m_knowledgeData.Enqueue(rootTable);

			MakeIdentifierTable(entityIds, entityIdTable, entityIdColumn);

			// Property table
			m_properties.Add(new PropertyData(new string[] { entityIdTable + "." + entityIdColumn }));
			// The group id takes the place of the definition id in the output, so callers see
			// values under the group.
			m_properties.Add(new PropertyData(
				groupTable.JoinTableAlias + ".PropertyGroupID",
				dataDefTable + ".DataType",
				entityIdTable + ".Value"));
		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			foreach ( SearchCondition searchCondition in searchConditions )
			{
				// Intrinsic members of a group are dropped, and only Property-table members are
				// searched.
				List<PropertyDefinition> defs = Table.PropertyGroup.Definitions(searchCondition.PropertyDefinitionId);

				// Remove properties that are on the core system files table -- those are the intrinsics
				List<long> ids = new List<long>();
				foreach ( PropertyDefinition def in defs )
					if ( ! IsIdIntrinsic(def.Id) )
						ids.Add(def.Id);

				string searchSql = string.Format("SELECT EntityId,Value FROM Property WHERE PropertyDefId IN ({0})",
					ids.Count > 0 ? DataUtils.ArrayToCommaDelimitedString(ids.ToArray()) : "NULL");

				KnowledgeData kdTable = Table.Knowledge.Make(searchSql, "EntityId",
					Table.Knowledge.RootTable.Identifier, "EntityId");
				m_knowledgeData.Enqueue(kdTable);
				// The group must have at least one definition, since defs[0] is read. The
				// condition uses the first definition's identity and data type with the caller's
				// operator and search string.
				PropertyDefinition def0 = defs[0];

				// Add the wanted condition
				m_conditions.Add(new SearchData(kdTable.JoinTableAlias + ".Value",
					System.Data.SqlDbType.Variant,
					new SearchCondition(
						def0.Id, def0.PropertySetId, def0.PropertyIdentifier, def0.DataType,
						searchCondition.SearchOperator, searchCondition.SearchString, searchCondition.PropSearchType)));
			}
		}
	}

	/// <summary>
	/// Resolves content searches through the indexing service into lists of entity ids.
	/// </summary>
	public class FullContentHandler : PropertyHandler
	{
		private FullContentInfo m_fullContentInfo;

		public FullContentHandler(Tables tables) : base (tables)
		{
			// The full-content settings are read once, when the handler is constructed, using the
			// current principal's knowledge vault.
			using ( new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem) )
			{
				m_fullContentInfo = KnowledgeVaults.GetFullContentInfo(
					SystemPrincipal.CurrentPrincipal.KnowledgeVault);
			}
		}

		protected override bool Filter(long propertyDefinitionId)
		{
			// Never accepts ids, so Get on this handler always returns false.
			return false;
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			// Accepts only AllPropertiesAndContent searches with a non-empty search string.
			return searchCondition!=null
					&& searchCondition.PropSearchType == SearchCondition.PropertySearchType.AllPropertiesAndContent
					&& searchCondition.SearchString != null
					&& searchCondition.SearchString.Length > 0;
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
			// Full text index data is filled in by everything else. Since getting the index
			// would always require a host of everything else, it becomes moot
		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			KnowledgeData RootTable = Table.Knowledge.RootTable;
			// The column is added before the Enabled check, so it remains even when the exception
			// is thrown.
			m_properties.Add(new PropertyData(new string[] { RootTable.JoinTableAlias + ".EntityId" }));

			if ( !m_fullContentInfo.Enabled )
				throw new EncodableException(CorePropertyErrCodes.FullContentSearchContentIndexingDisabled);

			foreach ( SearchCondition searchCondition in searchConditions )
			{
				// Each condition runs its own index query, and the ids found become a literal IN
				// list. An empty result becomes IN (NULL), which matches nothing.
				long[] idList = PerformFullContentSearch(searchCondition.ConstructContainsString());
				{
					SearchData sdItem = new SearchData(searchCondition);
					sdItem.SearchSQLTemplate = string.Format("{0}.EntityId IN ({1})",
						RootTable.JoinTableAlias,
						idList.Length > 0 ? DataUtils.ArrayToCommaDelimitedString(idList) : "NULL");
					m_conditions.Add(sdItem);
				}
			}
		}

		/// <summary>
		/// Pass the search query off to the search engine and retrieve a list of
		/// file identifiers.
		/// </summary>
		/// <param name="searchSql">The Indexing Service search query</param>
		/// <returns>Full content search results</returns>
		private long[] PerformFullContentSearch(String searchSql)
		{
			List<long> idList = new List<long>();

			try
			{
				// Build the full-text search query
				String fullSearchSql = string.Format("SELECT FileName FROM \"{0}\".{1}..SCOPE() WHERE CONTAINS(Contents, '{2}')",
					System.Environment.MachineName, m_fullContentInfo.CatalogName, searchSql);

				// Connect and issue the search query
				using ( System.Data.OleDb.OleDbConnection con = new System.Data.OleDb.OleDbConnection("Provider=MSIDXS;") )
				{
					IDbCommand cmd = con.CreateCommand();
					cmd.CommandText = fullSearchSql;
					cmd.CommandType = System.Data.CommandType.Text;
					con.Open();
					using ( IDataReader reader = cmd.ExecuteReader() )
					{
						while ( reader.Read() )
						{
							// Loop through the results, adding file identifiers
							// to a list
							string fileName = reader.GetString(0);
							// Only names with exactly three underscore-separated parts count, and
							// the middle part must parse as a long. Example: "x_1234_y" gives
							// 1234, while "x_y" and "x_abc_y" are ignored.
							string[] parts = fileName.Split('_');
							if ( parts.Length == 3 )
							{
								long fileIdentifier = 0;
								if ( Int64.TryParse(parts[1], out fileIdentifier) )
									idList.Add(fileIdentifier);
							}
						}
					}
				}
			}
			catch ( System.Data.OleDb.OleDbException exception )
			{
				uint errorCode = (uint)exception.ErrorCode;
				// The two listed provider codes become the indexing-service-disabled error. Any
				// other OLE DB error is rethrown unchanged.
				if ( errorCode == 0x8004181D || errorCode == 0x80041820 )
					throw new EncodableException(CorePropertyErrCodes.FullContentSearchIndexingServiceDisabled);
				throw;
			}

			// Return the list of file IDs back to the caller
			return idList.ToArray();
		}
	}


	/// <summary>
	/// Adds the conditions that every search needs: entity class, optional entity ids and optional
	/// containing folders.
	/// </summary>
	public class SearchRulesHandler : PropertyHandler
	{

		public SearchRulesHandler(Tables tables) : base (tables)
		{}

		protected override bool Filter(long propertyDefinitionId)
		{
			return false;
		}

		protected override bool Filter(SearchCondition searchCondition)
		{
			// Accepts every condition, including null, so Search runs it even with no conditions.
			// FindProperties ignores the condition list.
			return true;
		}

		protected override void GetProperties(List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass)
		{
		}

		protected override void FindProperties(List<SearchCondition> searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			KnowledgeData RootTable = Table.Knowledge.RootTable;
			m_knowledgeData.Enqueue(RootTable);
			m_properties.Add(new PropertyData(new string[] { RootTable.JoinTableAlias + ".EntityId" }));

			// Determine the entity search filter
			Searchable searchClass = SearchableEntityClass.GetSearchableEntityClass(entityClassId);
			// The class's filter table is joined when it has one, and the latest-version filter
			// only when latestOnly is requested.
			if ( searchClass.FilterId != null )
				Table.Knowledge.Select(searchClass.FilterId.Value, m_knowledgeData, null);
			// May have to run "latest-version" check
			if ( latestOnly && searchClass.LatestFilterId != null )
				Table.Knowledge.Select(searchClass.LatestFilterId.Value, m_knowledgeData, null);

			// required classid search
			SearchCondition ecidCondition = new SearchCondition(0, string.Empty, string.Empty, System.Data.SqlDbType.BigInt.ToString().ToLower(),
						(long)SearchCondition.SearchOperatorEnum.EqualsOperator, ((long)entityClassId).ToString(),
						SearchCondition.PropertySearchType.SingleProperty);
			// Root rows are always restricted to the requested entity class.
			m_conditions.Add(new SearchData(RootTable.JoinTableAlias + ".EntityClassId",
				System.Data.SqlDbType.BigInt, ecidCondition));

			// Optional - Entity ID search
			if ( entityIds != null && entityIds.Length > 0 )
			{
				// The entity ids are written directly into the SQL as an IN list.
				SearchData sdItem = new SearchData(new SearchCondition());
				sdItem.SearchSQLTemplate = string.Format("{0}.EntityId IN ({1})",
					RootTable.JoinTableAlias,
					DataUtils.ArrayToCommaDelimitedString(entityIds));
				m_conditions.Add(sdItem);
			}

			// Optional - Location-based search is through containment
			if ( locationIds != null && locationIds.Length > 0 )
			{
				// Each containment relationship from Folder to this class adds its own joined view
				// and ParentEntityId condition.
				RelationshipClass[] rels = (RelationshipClass[])Relationships.GetRelationshipClasses(
					RelationshipType.Containment, EntityClass.Folder, entityClassId).ToArray(typeof(RelationshipClass));
				foreach ( RelationshipClass rel in rels )
				{
					KnowledgeData relTable = Table.Knowledge.Make(rel
						.RelationshipView, "ChildEntityID", Table.Knowledge.RootTable.Identifier,
						"EntityId");
					m_knowledgeData.Enqueue(relTable);

					SearchData sdItem = new SearchData(new SearchCondition());
					sdItem.SearchSQLTemplate = string.Format("{0}.ParentEntityId IN ({1})",
						relTable.JoinTableAlias, DataUtils.ArrayToCommaDelimitedString(locationIds));
					m_conditions.Add(sdItem);
				}
			}
		}
	}
}
