/*
 * Describes a SQL table variable of BIGINT ids: the declare statement, an insert that splits the
 * current id list as a comma-delimited string, an optional audit-log insert, and inner-join
 * settings on its Id column.
 */
using static Connectivity.Core.Objects.KnowledgeData;
using Connectivity.Core.Util;
using System;
using System.Collections.Generic;

namespace Connectivity.Core.DataAccess
{
    public class IdentifierTable : AuxiliaryTable
    {
        private bool m_audit = false;
        private List<long> m_ids = new List<long>();

        private IdentifierTable() { }

        public IdentifierTable(long id) : this(id, false) { }

        public IdentifierTable(long id, bool audit)
        {
            m_audit = audit;

            // Id 5 gives the variable @Identifiers5 and the join alias t5.
            Name = "@Identifiers" + id.ToString();
            Identifier = id;
            JoinTable = String.Format("SELECT {0} FROM {1}", Column, Name);
            JoinColumn = Column;
            JoinTableAlias = "t" + id;
            JoinTableType = JoinType.Inner;
        }

        public string Column
        {
            get { return "Id"; }
        }

        public List<long> Identifiers
        {
            get { return m_ids; }
            set { m_ids = value; }
        }

        public override string CreateSQL
        {
            get { return String.Format("DECLARE {0} TABLE ({1} BIGINT)", Name, Column); }
        }

        public override string InsertSQL
        {
            // The list is read when this property is read, so ids set after construction are
            // included.
            get { return String.Format("INSERT INTO {0} SELECT Value FROM uf_TextSplitToBigIntArray(N'{1}', N',')", Name, DataUtils.ArrayToCommaDelimitedString<long>(m_ids.ToArray())); }
        }

        public override string AuditSQL
        {
            // Returns an empty string when auditing is off.
            get { return m_audit ? String.Format("INSERT INTO vw_AuditLog (EntityId) SELECT {0} FROM {1}", Column, Name) : String.Empty; }
        }
    }
}
