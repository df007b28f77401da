using System;
using System.Collections.Generic;
using System.Collections;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.DataAccess
    {
    /// <summary>
    /// Summary description for AuxiliaryTable
    /// </summary>
    public class AuxiliaryTable : KnowledgeData
        {
        /// <summary>
        /// Optional name of the auxiliary table
        /// </summary>
        private string m_name;

        /// <summary>
        /// Table name
        /// </summary>
        /// <overloads>
        /// Simple data access property to get/set the auxiliary table name
        /// </overloads>
        public string Name
            {
            set
                {
                m_name = value;
                }
            get
                {
                return m_name;
                }
            }

        /// <summary>
        /// Reads SQL statement (input) to create the auxiliary table. 
        /// </summary>
        /// <remarks>
        /// Base auxiliary table class retruns an empty string.  Override this property in a derived class.
        /// </remarks>
        public virtual string CreateSQL
            {
            get
                {
                return string.Empty;
                }
            }

        /// <summary>
        /// Reads SQL statement (input) to insert rows into the auxiliary table. 
        /// </summary>
        /// <remarks>
        /// Base auxiliary table class retruns an empty string.  Override this property in a derived class.
        /// </remarks>
        public virtual string InsertSQL
            {
            get
                {
                return string.Empty;
                }
            }

        /// <summary>
        /// Reads SQL statement (input) to record modifications made to rows in the auxiliary table.
        /// </summary>
        /// <remarks>
        /// Base auxiliary table class retruns an empty string.  Override this property in a derived class.
        /// </remarks>
        public virtual string AuditSQL
            {
            get
                {
                return string.Empty;
                }
            }

        /// <summary>
        /// Reads SQL statement (input) to delete the auxiliary table. 
        /// </summary>
        /// <remarks>
        /// Base auxiliary table class retruns an empty string.  Override this property in a derived class.
        /// </remarks>
        public virtual string DropSQL
            {
            get
                {
                return string.Empty;
                }
            }
        }

    /// <summary>
    /// Summary description for IntrinsicPropertyTable
    /// </summary>
    public class IntrinsicPropertyTable
        {
        /// <summary>
        /// This contains the index of the intrinsic properties of the class. Each denotes a column
        /// attribute of a manageable table. 
        /// </summary>        
        private Hashtable contents = new Hashtable();

        /// <summary>
        /// Creates an instance of the the data dictionary of the properties of the entity classes.
        /// </summary>
        public IntrinsicPropertyTable() 
            {
            contents = IntrinsicPropertyMap.GetAllIntrinsicPropertyMaps();
            }

        /// <summary>
        /// Returns the property map of the given property definition.
        /// </summary>
        /// <param name="propertyDefId"></param>
        /// <returns>The property map data, or null if none is known.</returns>
        public PropertyMapData Select( long propertyDefId ) 
            {
            // The key must be a boxed long; a key of another numeric type finds nothing and yields
            // null.
            return contents[ propertyDefId ] as PropertyMapData;
            }

        /// <summary>
        /// Reads instrinsic properities (tables/columns) associated with a particular 
        /// entity (class) from the data dictionary (propertymap)
        /// </summary>
        /// <param name="entityClassId">Entity object (class) to return properties of</param>
        /// <returns>Collection (list) of property ids</returns>
        public List<long> Select( EntityClass entityClassId, string[] dataTypeFilter ) 
            {
            List<long> list = new List<long>();

            // Types listed in the filter are left out, not kept. An empty filter returns every
            // property of the class, and a null filter throws.
            List<string> filter = new List<string>( dataTypeFilter );
            foreach ( PropertyMapData pm in contents.Values )
                if ( pm.EntityClassId == entityClassId && ! filter.Contains( pm.DataType ) )
                    list.Add( pm.PropertyDefID );

            return list;
            }
        }

    /// <summary>
    /// Summary description for KnowledgeTable
    /// </summary>
    public class KnowledgeTable
        {
        /// <summary>
        /// This contains the searchable tables and the relationshep to each other.
        /// </summary>        
        private Hashtable contents = new Hashtable();

        /// <summary>
        /// Counter that identifies the table uniquely.
        /// </summary>
        private long maxIdentifier = 1;

        /// <summary>
        /// Lowest known identifier
        /// It is initialized to the highest number possible. At initialization/load time,
        /// the smallest/lowest id is the identifier of the root table.
        /// </summary>
        private long rootKey = Int64.MaxValue;

        /// <summary>
        /// Data dictionary that contains the information about the possible targets to join/search
        /// and how this table is related to the source tables.
        /// This table is populated based on the entries in the metadata (dictionary).
        /// </summary>
        public KnowledgeTable() 
            {
            contents = QueryKnowledge.GetAllQueryKnowledge();

            // The lowest loaded identifier is taken as the root. With no entries the root key
            // stays at Int64.MaxValue and RootTable returns null.
            foreach ( KnowledgeData kd in contents.Values )
                {
                if ( kd.Identifier > maxIdentifier )
                    maxIdentifier = kd.Identifier;

                if ( kd.Identifier < rootKey )
                    rootKey = kd.Identifier;
                }
            }

        /// <summary>
        /// Search criteria target to be inserted into the table.
        /// </summary>
        /// <param name="joinTable">Table name of the search criteria target.</param>
        /// <param name="joinColumn">Column name of the search criteria target.</param>
        /// <param name="sourceTableId">Id (identifier) of the table associated with the target table.</param>
        /// <param name="sourceColumn">Column name of the table associated with the target table.</param>
        /// <returns>KnowledgeData</returns>
        public KnowledgeData Add( string joinTable, string joinColumn, long sourceTableId, string sourceColumn ) 
            {
            return Add( joinTable, joinColumn, sourceTableId, sourceColumn, KnowledgeData.JoinType.Inner );
            }

        /// <summary>
        /// Creates a search criteria target and inserts this into the table structure.
        /// </summary>
        /// <param name="joinTable">Table name of the search criteria target.</param>
        /// <param name="joinColumn">Column name of the search criteria target.</param>
        /// <param name="sourceTableId">Id (identifier) of the table associated with the target table.</param>
        /// <param name="sourceColumn">Column name of the table associated with the target table.</param>
        /// <param name="joinType">Type of join.</param>
        /// <returns>KnowledgeData</returns>
        public KnowledgeData Add( string joinTable, string joinColumn, long sourceTableId, string sourceColumn, KnowledgeData.JoinType joinType ) 
            {
            KnowledgeData kd = Make( joinTable, joinColumn, sourceTableId, sourceColumn, joinType );

            // Equality is checked against every entry, so adding the same join twice returns the
            // stored entry. The identifier consumed by Make is still spent.
            foreach ( KnowledgeData kdd in contents.Values )
                if ( kdd.Equals( kd ) ) 
                    return kdd;

            contents.Add( kd.Identifier, kd );
            return kd;
            }

        /// <summary>
        /// Creates a search criteria target.
        /// </summary>
        /// <param name="joinTable">Table name of the search criteria target.</param>
        /// <param name="joinColumn">Column name of the search criteria target.</param>
        /// <param name="sourceTableId">Id (identifier) of the table associated with the target table.</param>
        /// <param name="sourceColumn">Column name of the table associated with the target table.</param>
        /// <returns>KnowledgdeData for the selected target.</returns>
        public KnowledgeData Make( string joinTable, string joinColumn, long sourceTableId, string sourceColumn ) 
            {
            return Make( joinTable, joinColumn, sourceTableId, sourceColumn, KnowledgeData.JoinType.Inner );
            }

        /// <summary>
        /// Creates a search criteria target.
        /// This also computes for the next table identifier and the alias of the join table.
        /// </summary>
        /// <param name="joinTable">Table name of the search criteria target.</param>
        /// <param name="joinColumn">Column name of the search criteria target.</param>
        /// <param name="sourceTableId">Id (identifier) of the table associated with the target table.</param>
        /// <param name="sourceColumn">Column name of the table associated with the target table.</param>
        /// <param name="joinType">Type of SQL join</param>
        /// <returns>KnowledgdeData for the selected target.</returns>
        public KnowledgeData Make( string joinTable, string joinColumn, long sourceTableId, string sourceColumn, KnowledgeData.JoinType joinType ) 
            {
            // The counter is bumped before use, so a new entry never reuses an identifier loaded
            // from the metadata. If the highest loaded identifier is 12, the next entry gets 13
            // and alias "a13".
            long identifier = ++maxIdentifier;
            string joinTableAlias = "a" + identifier.ToString();

            // A source id of zero marks a root entry, which has no parent alias to copy and so
            // gets an empty source alias.
            if ( sourceTableId == 0 )
                {
                KnowledgeData root = new KnowledgeData( identifier, joinTable, joinTableAlias, joinColumn, sourceTableId, string.Empty, sourceColumn, joinType );
                return root;
                }
            else
                {
                // A nonzero source id must already be in the table; an unknown id throws instead
                // of producing a join with no parent alias.
                KnowledgeData parent = contents[ sourceTableId ] as KnowledgeData;

                if ( parent == null )
                    throw new CoreException( CoreErrCodes.BadId );

                KnowledgeData kd = new KnowledgeData( identifier, joinTable, joinTableAlias, joinColumn, sourceTableId, parent.JoinTableAlias , sourceColumn, joinType );
                return kd;
                }
            }

        /// <summary>
        /// Raeds the queue of KnowledgeData starting from the specified id (identifier) up to the root table.
        /// </summary>
        /// <param name="knowledgeId">Identifier of the Knowledge, that is, the starting table.</param>
        /// <param name="kd">A FIFO holder of KnowledgedData, starting from the root table.</param>
        /// <returns>The alias of the starting table (Knowledge Id)</returns>
        public string Select( long knowledgeId, Queue<KnowledgeData> kd, KnowledgeData.JoinType? joinType) 
            {
            return GetDependentTables(knowledgeId, kd, joinType);
            }

        /// <summary>
        /// Returns the entry point in the data dictionary, that is, the table in which data creation starts.
        /// </summary>
        public KnowledgeData RootTable
            {
            // Null when the table loaded no entries.
            get { return contents[ rootKey ] as KnowledgeData; }
            }

        /// <summary>
        /// Searches the table based on the provided knowledge id for the id of its source.
        /// </summary>
        /// <param name="knowledgeId">Identifier of a knowledge data, necessary to find dependent knowledge data.</param>
        /// <param name="kd">The queue object that holds the knowledge data being generated.</param>
        /// <returns>The alias of the source table.</returns>
        private string GetDependentTables( long knowledgeId, Queue<KnowledgeData> kd, KnowledgeData.JoinType? joinType ) 
            {
            KnowledgeData next = contents[ knowledgeId ] as KnowledgeData;

            // With a join type given, a copy is used so the shared entry's join type and source
            // alias stay unchanged.
            if ( joinType.HasValue )
                next = Copy( next, joinType.Value );

            // The recursion climbs through source ids until it reaches an entry with a source id
            // of zero. Because parents are queued before children, the queue is in join order from
            // the root. A source id that is not in the table makes the lookup return null and the
            // next step throws.
            if ( next.SourceTableId > 0 )
                next.SourceTableAlias = GetDependentTables( next.SourceTableId, kd, joinType);

            // This skips entries already queued, so two paths that share a parent produce one join
            // for it.
            if ( ! kd.Contains( next ) )
                kd.Enqueue( next );

            // return the alias of the join table of the current knowledge data in recursion.
            return next.JoinTableAlias;
            }

        /// <summary>
        /// Create an identical copy of a Knowledge Data with a new join type.
        /// </summary>
        /// <param name="src">Original knowledge data</param>
        /// <param name="joinType">join type for copy</param>
        /// <returns>A new KnowledgeData object with identical values except the join type.</returns>
        private KnowledgeData Copy( KnowledgeData src, KnowledgeData.JoinType joinType)
            {
            return new KnowledgeData(
                  src.Identifier
                , src.JoinTable
                , src.JoinTableAlias
                , src.JoinColumn
                , src.SourceTableId
                , src.SourceTableAlias
                , src.SourceColumn
                , joinType );
            }
        }

    /// <summary>
    /// Summary description for PropertyGroupTable
    /// </summary>
    public class PropertyGroupTable
        {
        /// <summary>
        /// This contains the group taggers.
        /// </summary>        
        private Hashtable contents = new Hashtable();

        /// <summary>
        /// Creates an instance of the the property group table, loading all property groups
        /// with their definitions.
        /// </summary>
        public PropertyGroupTable() 
            {
            contents = PropertyGroups.GetPropertyGroupsWithDefinitions( null );
            }

        /// <summary>
        /// Retrieves the properties belonging to the group specified.
        /// </summary>
        /// <param name="propertyGroupId">The ID of the property group</param>
        /// <returns>The property definitions of the group.</returns>
        public List<PropertyDefinition> Definitions( long propertyGroupId ) 
            {
            // Null for an id that is not a property group.
            return contents[ propertyGroupId ] as List<PropertyDefinition>;
            }

        /// <summary>
        /// Checks whether the Id belongs to a property group.
        /// </summary>
        /// <param name="propertyDefinitionId">The ID of the property group to check.</param>
        /// <returns></returns>
        public bool IsPropertyGroupId( long propertyDefinitionId ) 
            {
            return contents.Contains( propertyDefinitionId );
            }

        /// <summary>
        /// Clears the loaded property groups.
        /// </summary>
        public void Reset() 
            {
            contents.Clear();
            }
        }

    /// <summary>
    /// Contains the data dictionary, current and historical.
    /// </summary>
    public class Tables
        {
        /// <summary>
        ///  Data dictionary that contains the information about the columns/properties of an intrinsic table
        ///  and the data type of these columns.
        ///  This table is populated based on the enteries in the metadata (dictionary).
        /// </summary>    
        public IntrinsicPropertyTable PropertyMap;
        
        /// <summary>
        /// Data dictionary that contains the information about the possible targets to join/search
        /// and how this table is related to the source tables.
        /// This table is populated based on the entries in the metadata (dictionary).
        /// </summary>
        public KnowledgeTable Knowledge;

        /// <summary>
        /// This contains the group taggers.
        /// </summary>        
        public PropertyGroupTable PropertyGroup;

        /// <summary>
        /// Construct the class by instantiating the data dictionary.
        /// </summary>
        public Tables()
            {
            // The three dictionaries are loaded from metadata, in this order, when the object is
            // built.
            PropertyMap = new IntrinsicPropertyTable();
            Knowledge = new KnowledgeTable();
            PropertyGroup = new PropertyGroupTable();
            }
        }
    }
