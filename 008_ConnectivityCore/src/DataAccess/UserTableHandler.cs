using System.Collections.Generic;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Util;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
    {
    /// <summary>
    /// Summary description for UserTableHandler
    /// </summary>
    public class UserTableHandler : PropertyHandler
        {
        /// <summary>
        /// Create an instance of a <see cref="UserTableHandler"/> to manage access to user-defined
        /// tables.
        /// </summary>
        /// <remarks>
        /// See <see cref="PropertyHandler"/> for more details.
        /// </remarks>
        /// <param name="tables">
        /// The currently loaded set of data dictionary objects.
        /// </param>
        public UserTableHandler( Tables tables )
            : base( tables )
            {
            }

        /// <summary>
        /// Every search condition is accepted, so this handler never narrows the conditions it is
        /// given.
        /// </summary>
        protected override bool Filter( SearchCondition searchCondition )
            {
            return true;
            }

        protected override bool Filter( long propertyDefinitionId )
            {
            return true;
            }

        /// <summary>
        /// The entity, property and class arguments are not used; every call only queues the same
        /// two joins.
        /// </summary>
        protected override void GetProperties( List<long> entityIds, List<long> propertyDefinitionIds, EntityClass entityClass )
            {
            JoinUserTable();
            }

        protected override void FindProperties( List<SearchCondition> searchConditions, EntityClass entityClassId, bool latestOnly, long[] locationIds, long[] entityIds )
            {
            JoinUserTable();
            }

        private void JoinUserTable()
            {
            // The root table is queued first so the user table joined after it can refer to the
            // root's alias.
            KnowledgeData root = Table.Knowledge.RootTable;
            m_knowledgeData.Enqueue( root );
            // Make builds the join without adding it to the knowledge table, so repeated calls
            // never grow the shared dictionary.
            KnowledgeData joinTable = Table.Knowledge.Make( "v_User", "UserGroupID", root.Identifier, "CreateUserID" );
            m_knowledgeData.Enqueue( joinTable );
            }
        }
    }
