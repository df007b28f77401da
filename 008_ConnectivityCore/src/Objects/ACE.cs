/*
 * Pairs a user or group id with a list of permissions. The constructor stores the list reference
 * as given, so changes callers make through Permissions affect the same list.
 */
using System.Collections;

namespace Connectivity.Core.Objects
{
    public class ACE
    {
        private long m_userGroupId;
        private ArrayList m_permissions;

        public long UserGroupId { get { return m_userGroupId; } }
        public ArrayList Permissions { get { return m_permissions; } }

        public ACE(long userGroupId, ArrayList permissions)
        {
            m_userGroupId = userGroupId;
            m_permissions = permissions;
        }
    }
}
