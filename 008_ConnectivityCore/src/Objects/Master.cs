using System;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Class to hold reference to the master, including effective date users, id
    /// </summary>
    public abstract class Master : Entity
    {
        /// <summary>
        /// The master id is passed to Entity as its entity id; MasterId below only renames it.
        /// </summary>
        public Master(long masterId, DateTime createDate, long createUserId, string createUserName, bool active) :
            base(masterId, createDate, createUserId, createUserName, active)
        {
        }

        // Cosmetic property name changes
        public long MasterId
        {
            get { return EntityId; }
        }
    }
}
