/*
 * Defines read-only data carriers for users, knowledge associations and access permissions. It
 * also assembles SQL query text and runs the setup steps that install a knowledge database.
 * SQLBuilder collects select columns, table sources, joins, search conditions and auxiliary tables
 * through its Add methods, which deduplicate entries. Each read of its SQL property turns that
 * state into one script: auxiliary-table setup, then the SELECT statement, then auxiliary-table
 * cleanup. CoreServiceInstall picks a ServiceInstallBase subclass by database type; each subclass
 * registers script file names in its constructor. The IServiceInstall calls then run the scripts
 * for schema, stored procedures and data, plus code-based seeding.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections;
using Connectivity.Core.Util;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using System.Collections.Generic;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;

#region Objects
namespace Connectivity.Core.Objects
{
	#region Users, Groups, and Roles
	/// <summary>
	/// Serializable snapshot of a user account. Every field is set only by a constructor and
	/// exposed through a getter, so an instance cannot change after it is built.
	/// </summary>
	[Serializable]
	public class User {
		private long m_id;
		public long Id {
			get { return m_id; }
		}
		private string m_name;
		public string Name {
			get { return m_name; }
		}
		private string m_systemName;
		public string SystemName {
			get { return m_systemName; }
		}
		private bool m_isSuperUser;
		public bool IsSuperUser {
			get { return m_isSuperUser; }
		}
		private string m_firstName;
		public string FirstName {
			// A missing first or last name reads as an empty string, so callers can concatenate
			// names without null checks; the other strings are returned as stored.
			get { return (m_firstName == null) ? "" : m_firstName; }
		}
		private string m_lastName;
		public string LastName {
			get { return (m_lastName == null) ? "" : m_lastName; }
		}
		private string m_email;
		public string Email {
			get { return m_email; }
		}
		private long m_createUser;
		public long CreateUserId {
			get { return m_createUser; }
		}
		/// <summary>
		/// new DateTime() equals DateTime.MinValue, which is the create date seen by users built
		/// with the parameterless or id-only constructor.
		/// </summary>
		private DateTime m_createDate = new DateTime();
		public DateTime CreateDate {
			get { return m_createDate; }
		}
		private bool m_isActive;
		public bool IsActive {
			get { return m_isActive; }
		}

		public User() {
		}

		/// <summary>
		/// Builds a user that carries only its id; names stay null, flags stay false and
		/// CreateUserId is 0.
		/// </summary>
		public User( long id ) {
			this.m_id = id;
		}

		public User(long id, string name, string systemName, bool isSuperUser, string firstName, string lastName, string email, DateTime createDate, long createUserId, bool isActive) {
			this.m_id = id;
			this.m_name = name;
			this.m_systemName = systemName;
			this.m_isSuperUser = isSuperUser;
			this.m_firstName = firstName;
			this.m_lastName = lastName;
			this.m_email = email;
			this.m_createDate = createDate;
			this.m_createUser = createUserId;
			this.m_isActive = isActive;
		}

		public User(long id, string name, string systemName, bool isSuperUser, string firstName, string lastName, string email, DateTime createDate, long createUserId, bool isActive, ArrayList roles, ArrayList vaults, ArrayList licenses) {
			this.m_id = id;
			this.m_name = name;
			this.m_systemName = systemName;
			this.m_isSuperUser = isSuperUser;
			this.m_firstName = firstName;
			this.m_lastName = lastName;
			this.m_email = email;
			this.m_createDate = createDate;
			this.m_createUser = createUserId;
			this.m_isActive = isActive;
		}
	}
	#endregion

	#region Knowledge Associations
	/// <summary>
	/// Immutable link between two entities, given by FromId and ToId, recording who created it,
	/// when, and whether it is active. Subclasses add meaning only through extra fields and
	/// constructors.
	/// </summary>
	public abstract class Association {
		private long m_associationId = -1;
		private DateTime m_createDate = DateTime.MinValue;
		private long m_createUserId;
		private string m_createUserName;
		private long m_fromId;
		private long m_toId;
		private bool m_active;

		public Association(long associationId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active) {
			this.m_associationId = associationId;
			this.m_createDate = createDate;
			this.m_createUserId = createUserId;
			this.m_createUserName = createUserName;
			this.m_fromId = fromId;
			this.m_toId = toId;
			this.m_active = active;
		}

		public long AssociationId {
			get { return m_associationId; }
		}

		public DateTime CreateDate {
			get { return m_createDate; }
		}

		public long CreateUserId {
			get { return m_createUserId; }
		}

		public string CreateUserName {
			get { return m_createUserName; }
		}

		public long FromId {
			get { return m_fromId; }
		}

		public long ToId {
			get { return m_toId; }
		}

		public bool Active {
			get { return m_active; }
		}
	}

	/// <summary>
	/// Association subclass that adds a pinned flag. AttachmentId reads the same value as
	/// AssociationId.
	/// </summary>
	public class Attachment : Association {
		private bool m_pinned = true;

		/// <summary>
		/// Callers of this overload get an attachment that is always pinned; the field initializer
		/// and this assignment both set true.
		/// </summary>
		[Obsolete("added pinned parameter")]
		public Attachment(long attachmentId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active) : base(attachmentId, createDate, createUserId, createUserName, fromId, toId, active) {
			this.m_pinned = true;
		}

		public Attachment(long attachmentId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active, bool pinned) : base(attachmentId, createDate, createUserId, createUserName, fromId, toId, active) {
			m_pinned = pinned;
		}

		public long AttachmentId {
			get { return AssociationId; }
		}

		public bool Pinned {
			get { return m_pinned; }
		}
	}
	#endregion

	#region Permissions
	/// <summary>
	/// One permission setting: a permission id paired with its granted or denied value.
	/// </summary>
	public class AccessPermission {
		private long m_id;

		public long Id
		{
			get { return m_id; }
		}

		private bool m_value;

		public bool Value
		{
			get { return m_value; }
		}

		public AccessPermission(long id, bool val) {
			m_id = id;
			m_value = val;
		}
	}

	/// <summary>
	/// Describes a permission by id, name and description, with no value attached.
	/// </summary>
	public class AccessPermisionDefinition {
		private long m_id;

		public long Id
		{
			get { return m_id; }
		}

		private string m_name;

		public string Name
		{
			get { return m_name; }
		}

		private string m_desc;

		public string Description
		{
			get { return m_desc; }
		}

		public AccessPermisionDefinition(long id, string name, string desc) {
			this.m_id = id;
			this.m_name = name;
			this.m_desc = desc;
		}
	}

	/// <summary>
	/// Bundles permission definitions with permission groups. Both ArrayLists are kept by reference
	/// and are untyped, so the caller decides what they contain.
	/// </summary>
	public class AccessPermissionsAndGroups {
		private ArrayList m_defs;
		private ArrayList m_groups;

		public ArrayList Definitions {
			get { return m_defs; }
		}

		public ArrayList Groups {
			get { return m_groups; }
		}

		public AccessPermissionsAndGroups(ArrayList definitions, ArrayList groups) {
			m_defs = definitions;
			m_groups = groups;
		}
	}

	/// <summary>
	/// Named group of permissions whose Permissions list is stored by reference as given to the
	/// constructor.
	/// </summary>
	public class AccessPermissionGroup {
		private long m_id;

		public long Id
		{
			get { return m_id; }
		}

		private string m_name;

		public string Name
		{
			get { return m_name; }
		}

		private string m_desc;

		public string Description
		{
			get { return m_desc; }
		}

		private ArrayList m_permissions;

		public ArrayList Permissions
		{
			get { return m_permissions; }
		}

		public AccessPermissionGroup(long id, string name, string description, ArrayList permissions) {
			this.m_id = id;
			this.m_name = name;
			this.m_desc = description;
			this.m_permissions = permissions;
		}
	}
	#endregion
}
#endregion

#region DataAccess
namespace Connectivity.Core.DataAccess
{
	#region SQLBuilder
	/// <summary>
	/// Accumulates the parts of a query in five collections and renders them as SQL text on demand.
	/// Adding parts never produces text; only the SQL getter does, and it can be read repeatedly as
	/// more parts are added.
	/// </summary>
	public class SQLBuilder
	{
		#region public methods
		/// <summary>
		/// Every Add method except AddToTableJoins skips entries the target collection already
		/// contains, as judged by Contains on that element type.
		/// </summary>
		public void AddToSelectList(List<PropertyData> select_list)
		{
			Append<PropertyData>(select_list, ref m_selectList, true);
		}
		public void AddToTableSources(Queue<KnowledgeData> table_source)
		{
			Append(table_source, ref m_tableSource, true);
		}

		/// <summary>
		/// Joins can keep duplicates when filterDuplicates is false, so the same join entry can
		/// appear twice in the FROM section.
		/// </summary>
		public void AddToTableJoins(Queue<KnowledgeData> table_joins, bool filterDuplicates)
		{
			Append(table_joins, ref m_tableJoins, filterDuplicates);
        }

		public void AddToWhereConditions(List<SearchData> search_condition)
		{
			Append<SearchData>(search_condition, ref m_whereConditions, true);
		}

        public void AddAuxiliaryTables(List<AuxiliaryTable> auxTables)
        {
            Append<AuxiliaryTable>(auxTables, ref m_auxTables, true);
        }

		/// <summary>
		/// Output order matters: auxiliary tables must be created and filled before the SELECT
		/// reads them, and dropped only after it.
		/// </summary>
		public string SQL
		{
			get
            {
                StringBuilder SQL = new StringBuilder();
                string auxQry = BuildAuxiliaryTables();
                // Empty builders return String.Empty, so no blank line is written when there are
                // no auxiliary tables.
                if (auxQry != String.Empty)
                    SQL.AppendLine(auxQry);
                string select_list = BuildSelectList();
                // With no select columns the whole SELECT, FROM, join and WHERE block is left out,
                // yet auxiliary setup and cleanup are still emitted.
                if (select_list.Length > 0)
                {
                    SQL.AppendLine("SELECT");
                    SQL.AppendLine(select_list);
                    SQL.AppendLine(BuildTableSource());
                    SQL.AppendLine(BuildTableJoins());
                    SQL.AppendLine(BuildWhereClause());
                }

                // Cleanup runs over the same auxiliary tables as setup, so each table created
                // above is dropped in the same order.
                auxQry = BuildAuxiliaryTableCleanup();
                if (auxQry != String.Empty)
                    SQL.AppendLine(auxQry);

                return SQL.ToString();
			}
		}
		#endregion

		#region private methods
		/// <summary>
		/// Writes a comma-separated column list. Each PropertyData adds its DefinitionId and
		/// DataType, when present, ahead of its columns. For example, DefinitionId "d", DataType
		/// "t" and Columns {"a","b"} give "d,t,a," then "b" on the next line; a second entry starts
		/// with a comma.
		/// </summary>
		private string BuildSelectList()
		{
			var sb = new StringBuilder();
			foreach (PropertyData pd in m_selectList)
			{
				if (sb.Length > 0)
					sb.Append(",");
                if (!String.IsNullOrEmpty(pd.DefinitionId))
					sb.Append(pd.DefinitionId + ",");
                if (!String.IsNullOrEmpty(pd.DataType))
                    sb.Append(pd.DataType + ",");
                // The separator is left off the last column because the next PropertyData supplies
                // its own leading comma.
                for (int i = 0; i < pd.Columns.Length; ++i)
				{
					string sep = (i < pd.Columns.Length - 1) ? "," : string.Empty;
					sb.AppendLine(pd.Columns[i] + sep);
				}
			}
			return sb.ToString();
		}

		/// <summary>
		/// The first source starts the FROM keyword and later sources are comma-joined. For
		/// example, sources T1 AS a and T2 AS b render as "FROM", "T1 AS a" and ",T2 AS b".
		/// </summary>
		private string BuildTableSource()
		{
            var sb = new StringBuilder();

            foreach (KnowledgeData kd in m_tableSource)
            {
                if (sb.Length == 0)
                    sb.AppendLine("FROM");
                else
                    sb.Append(",");
                sb.AppendFormat("{0} AS {1}\n", JoinTableSourceString(kd.JoinTable), kd.JoinTableAlias);
            }

            return sb.ToString();
		}

		/// <summary>
		/// Renders explicit joins in queue order, then one join per auxiliary table. Passing each
		/// AuxiliaryTable to BuildTableJoin means it is joined through its own join fields, like
		/// any other join entry.
		/// </summary>
		private string BuildTableJoins()
		{
			StringBuilder sb = new StringBuilder();
			foreach (KnowledgeData kd in m_tableJoins)
			{
				string join = BuildTableJoin(kd);
				if (join != String.Empty)
					sb.AppendLine(join);
            }

            foreach (AuxiliaryTable aux in m_auxTables)
            {
                string join = BuildTableJoin(aux);
                if (join != String.Empty)
                    sb.AppendLine(join);
            }

			return sb.ToString();
		}

        /// <summary>
        /// Produces one JOIN line from a join entry. For example, LeftOuter, table Props, alias p,
        /// join column EntityId, source alias e and source column Id give "LEFT OUTER JOIN Props AS
        /// p ON p.EntityId=e.Id ", followed by any extra column pairs.
        /// </summary>
        private string BuildTableJoin(KnowledgeData td)
        {
            // An entry with an empty JoinTable adds no join, and the caller then drops the empty
            // string.
            if (td.JoinTable.Length == 0)
                return String.Empty;
            else
                return String.Format("{0} {1} AS {2} ON {2}.{3}={4}.{5} {6}",
                                        JoinTypeString(td.JoinTableType),
                                        JoinTableSourceString(td.JoinTable),
                                        td.JoinTableAlias,
                                        td.JoinColumn,
                                        td.SourceTableAlias,
                                        td.SourceColumn,
                                        ExtraJoinConditionals(td));
        }

		/// <summary>
		/// Conditions whose CombineType is not Optional are ANDed together. Optional ones are
		/// grouped by their SearchCondition instance, ORed inside a group, and each group is ANDed
		/// as a parenthesised block. For example, mandatory A plus an optional group {B, C} gives
		/// "WHERE", "A", "AND (", "B", "OR C", ")".
		/// </summary>
		private string BuildWhereClause()
		{
			StringBuilder sbMandatory = new StringBuilder();
            var sbSearch = new Dictionary<SearchCondition, StringBuilder>();
            
            foreach (SearchData sd in m_whereConditions)
			{
                // The column is cast first so its SQL type fits the value type the condition
                // compares against; only then does the condition wrap it into a predicate.
                string where = DoExplicitConversion(sd.Column, sd.DataType, sd.SearchCondition.ValueType);

                where = sd.SearchCondition.ConstructSQLClause(where);
                // A non-empty template is a format string whose {0} receives the finished
                // predicate, letting the caller embed it in a larger expression.
                if (sd.SearchSQLTemplate != null && sd.SearchSQLTemplate.Length > 0)
                {
                    where = String.Format(sd.SearchSQLTemplate, where);
                }

                if (sd.SearchCondition.CombineType != SearchCondition.CombiningOption.Optional)
                {
                    sbMandatory.AppendLine(((sbMandatory.Length == 0) ? String.Empty : "AND ") + where);
                }
                else
                {
                    StringBuilder sb;
                    // Grouping uses the SearchCondition as a dictionary key, so optional entries
                    // share a group only when their conditions are equal as keys.
                    if (!sbSearch.TryGetValue(sd.SearchCondition, out sb))
                        sbSearch[sd.SearchCondition] = new StringBuilder().AppendLine(where);
                    else
                        sb.AppendLine("OR " + where);
                }
			}

            StringBuilder sbFinal = new StringBuilder();

            // The WHERE keyword is written only when at least one condition exists; with none, the
            // query has no WHERE clause at all.
            if (sbMandatory.Length > 0 || sbSearch.Count > 0)
                sbFinal.AppendLine("WHERE");

            if (sbMandatory.Length > 0)
                sbFinal.Append(sbMandatory.ToString());

            // Without mandatory conditions the first group opens with "(" rather than "AND (", so
            // the clause never begins with AND.
            bool firstClause = sbMandatory.Length == 0;
            foreach (StringBuilder sbSearchClause in sbSearch.Values)
            {
                // A single optional group with nothing mandatory needs no parentheses, so its OR
                // chain is written bare after WHERE.
                if (sbMandatory.Length == 0 && sbSearch.Count == 1)
                    sbFinal.Append(sbSearchClause.ToString());
                else
                {
                    sbFinal.AppendLine(firstClause ? "(" : "AND (");
                    sbFinal.Append(sbSearchClause.ToString());
                    sbFinal.AppendLine(")");
                }
                firstClause = false;
            }

            return sbFinal.ToString();
		}

        /// <summary>
        /// For each auxiliary table, in order, emits its create, insert and audit statements,
        /// skipping any that are empty.
        /// </summary>
        private string BuildAuxiliaryTables()
        {
            var sb = new StringBuilder();
            foreach (AuxiliaryTable t in m_auxTables)
            {
                string temp = t.CreateSQL;
                if (temp != String.Empty)
                    sb.AppendLine(temp);
                temp = t.InsertSQL;
                if (temp != String.Empty)
                    sb.AppendLine(temp);
                temp = t.AuditSQL;
                if (temp != String.Empty)
                    sb.AppendLine(temp);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Emits each auxiliary table's drop statement so the setup done by BuildAuxiliaryTables is
        /// undone after the query.
        /// </summary>
        private string BuildAuxiliaryTableCleanup()
        {
            var sb = new StringBuilder();
            foreach (AuxiliaryTable t in m_auxTables)
            {
                string temp = t.DropSQL;
                if (temp != String.Empty)
                    sb.AppendLine(temp);
            }
            return sb.ToString();
        }

		/// <summary>
		/// Appends items in source order. With filtering on, each item is checked with Contains
		/// against the destination, including items added earlier in the same call, so duplicates
		/// inside the source collapse too.
		/// </summary>
		private static void Append<T>(List<T> source, ref List<T> destination, bool filterDuplicates)
		{
			foreach (T t in source)
			{
				// Contains scans the whole destination, so filtering costs one linear search per
				// added item.
				if (filterDuplicates == false || destination.Contains(t) == false)
				{
					destination.Add(t);
				}
			}
		}

		private static void Append(Queue<KnowledgeData> source, ref Queue<KnowledgeData> destination, bool filterDuplicates)
		{
			foreach (KnowledgeData kd in source)
			{
				if (filterDuplicates == false || destination.Contains(kd) == false)
				{
					destination.Enqueue(kd);
				}
			}
		}

		/// <summary>
		/// Maps a join type to its SQL keyword, so FullOuter becomes "FULL JOIN" and Inner becomes
		/// "INNER JOIN".
		/// </summary>
		private static string JoinTypeString(Objects.KnowledgeData.JoinType joinType)
		{
			string ret = String.Empty;
			switch (joinType)
			{
				case KnowledgeData.JoinType.LeftOuter:
					ret = "LEFT OUTER";
					break;
				case KnowledgeData.JoinType.RightOuter:
					ret = "RIGHT OUTER";
					break;
				case KnowledgeData.JoinType.FullOuter:
					ret = "FULL";
					break;
				case KnowledgeData.JoinType.Inner:
					ret = "INNER";
					break;
			}
			// A value outside the four cases leaves ret empty and yields " JOIN" with a leading
			// space.
			return ret + " JOIN";
        }

        /// <summary>
        /// Decides whether a join source is a plain table name or a derived table. A string with no
        /// whitespace, such as "dbo.Props", or a bracketed name such as "[My Table]" is used as is;
        /// anything else, such as "SELECT Id FROM T", is wrapped in parentheses so it can take an
        /// alias.
        /// </summary>
        private static string JoinTableSourceString(string joinTable)
        {
            // The pattern is compiled on every call because it is created inside the method.
            Regex normalId = new Regex(@"^\S*$|^\[.*\]$");
            MatchCollection match = normalId.Matches(joinTable);
            if (match.Count != 1)
                return "(" + joinTable + ")";
            return joinTable;
        }

		/// <summary>
		/// Adds an equality for every extra column pair after the main ON condition. Each pair is
		/// joined with AND, for example " AND p.Rev=e.Rev" when the pair's source column is
		/// "e.Rev".
		/// </summary>
		private object ExtraJoinConditionals(KnowledgeData td)
		{
			StringBuilder sb = new StringBuilder();
			foreach (KnowledgeData.ColumnPair pair in td.ColumnPairs)
			{
				// Only the join column is given the join alias; the source column is inserted
				// exactly as stored in the pair.
				sb.Append(String.Format(" AND {0}.{1}={2}", td.JoinTableAlias, pair.JoinColumn, pair.SourceColumn));
			}
			return sb.ToString();
		}

		#endregion

        /// <summary>
        /// These collections hold the builder's whole state; they are only ever added to, never
        /// cleared, for the life of the instance.
        /// </summary>
        private List<PropertyData> m_selectList = new List<PropertyData>();

        private Queue<Objects.KnowledgeData> m_tableSource = new Queue<Objects.KnowledgeData>();

        private Queue<Objects.KnowledgeData> m_tableJoins = new Queue<Objects.KnowledgeData>();

        private List<SearchData> m_whereConditions = new List<SearchData>();

        private List<AuxiliaryTable> m_auxTables = new List<AuxiliaryTable>();

        /// <summary>
        /// Wraps a column in a CAST when its SQL type and the compared value's type need it;
        /// otherwise it returns the column unchanged. Both type names are compared lower-cased. For
        /// example, column "p.Val" of type "DateTime" against value type "int" gives "CAST(p.Val AS
        /// INT)". A null type throws on ToLower.
        /// </summary>
        private static string DoExplicitConversion(string column, string colType, string valType)
        {
            colType = colType.ToLower();
            valType = valType.ToLower();

            string formatString = "{0}";
            // A value type of "any" overrides the column type and always compares as Unicode text.
            if (valType == "any")
            {
                formatString = "CAST({0} AS NVARCHAR(4000))";
            }
            else
            {
                switch (colType)
                {
                    // Date columns are cast only to the numeric and bit types listed; against any
                    // other value type they stay uncast.
                    case "datetime":    // datetime
                        if (valType == "float"
                         || valType == "float(53)"
                         || valType == "real"
                         || valType == "bigint"
                         || valType == "int"
                         || valType == "smallint"
                         || valType == "tinyint"
                         || valType == "bit")
                            formatString = "CAST({0} AS " + valType.ToUpper() + ")";
                        break;
                    // sql_variant columns are always cast, to the value type itself, except that
                    // nvarchar gets an explicit 4000-character length.
                    case "variant":     // sql_variant
                        if (valType == "nvarchar")
                            formatString = "CAST({0} AS NVARCHAR(4000))";
                        else
                            formatString = "CAST({0} AS " + valType.ToUpper() + ")";
                        break;
                    // ntext columns are cast to NVARCHAR(4000) for any value type other than
                    // ntext; column types not matched by a case stay uncast.
                    case "ntext":   // ntext
                        if (valType != "ntext")
                            formatString = "CAST({0} AS NVARCHAR(4000))";
                        break;
                }
            }

            return string.Format(formatString, column);
        }

	}
	#endregion

    #region ServiceInstallBase
    /// <summary>
    /// Base class for database installers. Subclasses register script file names, and the
    /// IServiceInstall entry points run them through overridable hooks. All three script lists
    /// start empty, so a subclass that registers nothing runs no scripts.
    /// </summary>
    public abstract class ServiceInstallBase : IServiceInstall
    {
        #region Protected Methods

        /// <summary>
        /// Each Set method replaces the whole list rather than adding to it. The scripts later run
        /// in the order passed here.
        /// </summary>
        protected void SetSchemaScripts(params string[] scripts)
        {
            m_schemaScripts = scripts;
        }

        protected void SetSprocScripts(params string[] scripts)
        {
            m_sprocScripts = scripts;
        }

        protected void SetInitScripts(params string[] scripts)
        {
            m_initScripts = scripts;
        }

        /// <summary>
        /// Subclasses can override these hooks to add code-based steps; calling the base method
        /// keeps the registered scripts running.
        /// </summary>
        protected virtual void OnCreateSchema() //default
        {
            ExecuteScripts(m_schemaScripts);
        }

        protected virtual void OnCreateStoredProcedures() //default
        {
            ExecuteScripts(m_sprocScripts);
        }

        protected virtual void OnInitializeMasterData()
        {
            // do nothing
        }

        protected virtual void OnInitializeData() //default
        {
            ExecuteScripts(m_initScripts);
        }

        #endregion

        #region IServiceInstall Implementation
        /// <summary>
        /// The interface methods are implemented explicitly, so they can be called only through an
        /// IServiceInstall reference, and callers reach the protected hooks only this way.
        /// </summary>
        void IServiceInstall.CreateSchema()
        {
            try
            {
                OnCreateSchema();
            }
            catch (Exception e)
            {
                // Any failure is rethrown as a CoreException whose error code names the install
                // step, with the original exception kept as the inner cause.
                throw new CoreException(CoreErrCodes.CreateKnowledgeDatabaseSchema, e);
            }
        }

        void IServiceInstall.CreateStoredProcedures()
        {
            try
            {
                OnCreateStoredProcedures();
            }
            catch (Exception e)
            {
                throw new CoreException(CoreErrCodes.UpdateKnowledgeDatabaseSprocs, e);
            }
        }

        void IServiceInstall.InitializeData()
        {
            try
            {
                OnInitializeData();
            }
            catch (Exception e)
            {
                throw new CoreException(CoreErrCodes.InitializeKnowledgeDatabase, e);
            }
        }

        /// <summary>
        /// Unlike the other three steps, master-data failures are not wrapped, so the hook's own
        /// exception reaches the caller.
        /// </summary>
        void IServiceInstall.InitializeMasterData()
        {
            OnInitializeMasterData();
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Resolves each script name against the configured scripts folder and runs the scripts one
        /// after another; an exception from any script stops the rest.
        /// </summary>
        protected void ExecuteScripts(string[] scripts)
        {
            string scriptsPath = DatabaseConfiguration.Instance().SystemScriptsStore;
            foreach (string script in scripts)
            {
                // Path.Combine joins folder and file name, so VersionSchema.sql becomes that file
                // inside the configured scripts folder.
                SQLScript.ExecuteScript(Path.Combine(scriptsPath, script));
            }
        }
        #endregion

        #region Members

        /// <summary>
        /// Empty arrays rather than null let ExecuteScripts loop safely when a subclass leaves a
        /// list unset.
        /// </summary>
        private string[] m_schemaScripts = new string[0];
        private string[] m_sprocScripts = new string[0];
        private string[] m_initScripts = new string[0];

        #endregion
    }

    #endregion

    /// <summary>
    /// Holds the script file names and the system names of built-in roles, groups and users. Its
    /// factory returns the installer for a database type.
    /// </summary>
    public class CoreServiceInstall
    {
        private const string VERSION_SCHEMA_SCRIPT = "VersionSchema.sql";
        private const string VERSION_SPROC_SCRIPT = "VersionSprocs.sql";
        // vault scripts

        private const string VAULT_SCHEMA_SCRIPT = "VaultSchema.sql";
        private const string VAULT_SPROC_SCRIPT = "VaultSprocs.sql";
        private const string VAULT_INIT_SCRIPT = "VaultInit.sql";
        private const string VAULT_WORKFLOW_SPROC_SCRIPT = "WorkflowSprocs.sql";
        private const string VAULT_WORKFLOW_SCHEMA_SCRIPT = "WorkflowSchema.sql";
        // master scripts
        private const string MASTER_SCHEMA_SCRIPT = "MasterSchema.sql";
        private const string MASTER_SPROCS_SCRIPT = "MasterSprocs.sql";
        private const string MASTER_WORKFLOW_SCHEMA_SCRIPT = "WorkflowMasterSchema.sql";
        private const string MASTER_WORKFLOW_SPROCS_SCRIPT = "WorkflowMasterSprocs.sql";

        /// <summary>
        /// Only four database types have an installer. Unknown gets an installer that runs nothing,
        /// and any other value returns null, so callers must check for null before use.
        /// </summary>
        public static IServiceInstall CreateServiceInstall(KnowledgeDatabaseType databasetype)
        {
            switch (databasetype)
            {
                case KnowledgeDatabaseType.Vault:
                    return new VaultInstall();
                case KnowledgeDatabaseType.Library:
                    return new LibraryInstall();
                case KnowledgeDatabaseType.KnowledgeVaultMaster:
                    return new MasterInstall();
                case KnowledgeDatabaseType.Unknown:
                    return new NullInstall();
              default:
                  return null;
            }
        }

        public const string ADMIN_ROLE_SYS_NAME = "Administrator";
        public const string ADMIN_USER_SYS_NAME = "Administrator";
        public const string GUEST_USER_SYS_NAME = "Guest";
        public const string EVERYONE_GRP_SYS_NAME = "Everyone";
        public const string ADMS_SYS_NAME = "Autodesk System";

        #region VaultInstall
        /// <summary>
        /// Inherits only the base behaviour; with no scripts registered, every install step
        /// completes without doing anything.
        /// </summary>
        internal class NullInstall : ServiceInstallBase
        {
        }
        /// <summary>
        /// Installs a vault database: version, vault and workflow scripts for schema and
        /// procedures, then one init script followed by code-based initialisers.
        /// </summary>
        internal class VaultInstall : ServiceInstallBase
        {
            #region Constructors

            public VaultInstall()
            {
                // The version scripts come first in every installer that registers scripts, ahead
                // of the type-specific ones.
                SetSchemaScripts(VERSION_SCHEMA_SCRIPT, VAULT_SCHEMA_SCRIPT, VAULT_WORKFLOW_SCHEMA_SCRIPT);
                SetSprocScripts(VERSION_SPROC_SCRIPT, VAULT_SPROC_SCRIPT, VAULT_WORKFLOW_SPROC_SCRIPT);
                SetInitScripts(VAULT_INIT_SCRIPT);
            }

            #endregion

            #region Overridden Methods

            /// <summary>
            /// Base runs the vault init script first, so the rows it inserts exist before the
            /// following initialisers run.
            /// </summary>
            protected override void OnInitializeData()
            {
                base.OnInitializeData();

                // These initialisers run in a fixed order; MetadataState is initialised with false
                // here, while the master installer passes true.
                PropertyDefinitionSource.Initialize();
                PropertyConstraints.Initialize();
                Relationships.Initialize();
                QueryKnowledge.Initialize();
                MetadataState.Initialize(false);
            }

            #endregion
        }

        #endregion

        #region LibraryInstall

        /// <summary>
        /// Installs a library database using only the version scripts.
        /// </summary>
        internal class LibraryInstall : ServiceInstallBase
        {
            #region Constructors

            public LibraryInstall()
            {
                SetSchemaScripts(VERSION_SCHEMA_SCRIPT);
                SetSprocScripts(VERSION_SPROC_SCRIPT);
            }

            #endregion

            #region Overridden Methods

            /// <summary>
            /// No init scripts are registered, so the base call runs nothing and only the metadata
            /// state is initialised.
            /// </summary>
            protected override void OnInitializeData()
            {
                base.OnInitializeData();

                MetadataState.Initialize(false);
            }
            #endregion
        }

        #endregion

        #region MasterInstall

        /// <summary>
        /// Installs the master database: version, master and workflow-master scripts, then roles,
        /// options, backup state and product data, all set up in code.
        /// </summary>
        internal class MasterInstall : ServiceInstallBase
        {
            #region Constructors

            public MasterInstall()
            {
                SetSchemaScripts(VERSION_SCHEMA_SCRIPT, MASTER_SCHEMA_SCRIPT, MASTER_WORKFLOW_SCHEMA_SCRIPT);
                SetSprocScripts(VERSION_SPROC_SCRIPT, MASTER_SPROCS_SCRIPT, MASTER_WORKFLOW_SPROCS_SCRIPT);
            }

            #endregion

            #region Overridden Methods

            /// <summary>
            /// Order matters here: roles and users exist before options and products are seeded,
            /// and InitializeAllProducts runs last.
            /// </summary>
            protected override void OnInitializeData()
            {
                // No init scripts are registered for the master, so this call runs nothing; the
                // overridden hook is kept for consistency.
                base.OnInitializeData();

                InitializeRolesAndPermissions();

                // The last-restored option is reset to an empty string on every data
                // initialisation.
                KnowledgeMasters.SetKnowledgeOption("LastRestoredBackupDateTime", "");

                //Add Backup/Restore MasterID
                string resID = KnowledgeMasters.GetKnowledgeOption("_MasterId");
                // A master id is generated only when none is stored yet, so a repeated
                // initialisation keeps the existing id.
                if (resID == null)
                {
                    Guid mg1JobId = Guid.NewGuid();
                    KnowledgeMasters.SetKnowledgeOption("_MasterId", mg1JobId.ToString());
                }

                KnowledgeMasters.IncrementalBackupRestore.Init();

                // The metadata state is initialised after the options and backup state are set,
                // with true, the flag used only by this installer.
                MetadataState.Initialize(true);

                InitializeAllProducts();
            }
            #endregion

            /// <summary>
            /// Lets every installed product seed its own master data, and then records the
            /// products (all of them, as the master's compatibility check counts them) and the
            /// installed facilities.
            /// </summary>
            private void InitializeAllProducts()
            {
                // A factory created with the Unknown type is used here to list every product's
                // installer, not those of one database type.
                ProductFactory productFactory = new ProductFactory(KnowledgeDatabaseType.Unknown);
                foreach (IServiceInstall serviceInstall in productFactory.GetServiceInstalls())
                {
                    serviceInstall.InitializeMasterData();
                }

                // Products are recorded only after each has seeded its master data; a failure in
                // any installer stops the loop before anything is recorded.
                productFactory.SetInstalledProducts();
                FacilitiesUtilities.SetInstalledFacilites();
            }

            /// <summary>
            /// Seeds the built-in role, group, users and system permissions. Display names come
            /// from localised resources, while system names come from the constants above.
            /// </summary>
            private static void InitializeRolesAndPermissions()
            {
                // The resource lookup uses the executing assembly, so the resource names must be
                // embedded in this same assembly.
                System.Resources.ResourceManager resourceMgr = new System.Resources.ResourceManager("Connectivity.Core.DataAccess.UserRolePermissionResources", System.Reflection.Assembly.GetExecutingAssembly());

                //Create Default Role
                long adminRoleId = Roles.AddRole(resourceMgr.GetString("AdminRole"), CoreServiceInstall.ADMIN_ROLE_SYS_NAME, string.Empty);

                //Seed Default Groups
                Groups.AddGroup(0, resourceMgr.GetString("EveryoneGroup"), CoreServiceInstall.EVERYONE_GRP_SYS_NAME, true, string.Empty, null, null, false);

                //Create the "Administrator" User
                User adminUser = Users.AddUser(0, resourceMgr.GetString("AdminUser"), CoreServiceInstall.ADMIN_USER_SYS_NAME, string.Empty, true, true, string.Empty, resourceMgr.GetString("AdminUser"), string.Empty, new long[] { adminRoleId }, null, null);
                // Runs right after the administrator exists and before the next two users, which
                // both name the administrator's id as their creator.
                Users.SetCreateUserId();

                //Create "Guest" User        
                Users.AddUser(adminUser.Id, resourceMgr.GetString("GuestUser"), CoreServiceInstall.GUEST_USER_SYS_NAME, string.Empty, false, false, string.Empty, resourceMgr.GetString("GuestUser"), string.Empty, null, null, null);

                //Create "Autodesk System" User
                Users.AddUser(adminUser.Id, CoreServiceInstall.ADMS_SYS_NAME, CoreServiceInstall.ADMS_SYS_NAME, string.Empty, false, true, string.Empty, String.Empty, String.Empty, null, null, null);

                //Create Default Permissions
                Roles.AddPermission(Permission.SystemPermission.UserCreate, resourceMgr.GetString("UserCreate"), new long[] { adminRoleId });
                // Every system permission is granted only to the administrator role created at the
                // start of this method.
                Roles.AddPermission(Permission.SystemPermission.UserRead, resourceMgr.GetString("UserRead"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.UserUpdate, resourceMgr.GetString("UserUpdate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.UserAssignRole, resourceMgr.GetString("UserAssignRole"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.UserSetPassword, resourceMgr.GetString("UserSetPassword"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.UserActivate, resourceMgr.GetString("UserActivate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.AdminUserUpdate, resourceMgr.GetString("AdminUserUpdate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.AdminUserRead, resourceMgr.GetString("AdminUserRead"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultCreate, resourceMgr.GetString("VaultCreate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultDelete, resourceMgr.GetString("VaultDelete"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultAttach, resourceMgr.GetString("VaultAttach"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultDetach, resourceMgr.GetString("VaultDetach"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultBackup, resourceMgr.GetString("VaultBackup"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultRestore, resourceMgr.GetString("VaultRestore"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultMove, resourceMgr.GetString("VaultMove"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultMigrate, resourceMgr.GetString("VaultMigrate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultOptionsSet, resourceMgr.GetString("VaultOptionsSet"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.VaultOptionsGet, resourceMgr.GetString("VaultOptionsGet"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.LibraryCreate, resourceMgr.GetString("LibraryCreate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.LibraryDelete, resourceMgr.GetString("LibraryDelete"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.LibraryAttach, resourceMgr.GetString("LibraryAttach"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.LibraryDetach, resourceMgr.GetString("LibraryDetach"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.LibraryMigrate, resourceMgr.GetString("LibraryMigrate"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.ACLRead, resourceMgr.GetString("ACLRead"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.ACLWrite, resourceMgr.GetString("ACLWrite"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.AccessCloakedEntities, resourceMgr.GetString("AccessCloakedEntities"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.ManageSite, resourceMgr.GetString("ManageSite"), new long[] { adminRoleId });
                Roles.AddPermission(Permission.SystemPermission.ReplicateSite, resourceMgr.GetString("ReplicateSite"), new long[] { adminRoleId });
            }
        }
        #endregion
    }
}
#endregion
