using System.Security;
using System.Data.SqlClient;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;

namespace Connectivity.Core.DataAccess
{
    /// Abstract base class for entity builders.
    /// This class also has the array of built objects
    public abstract class EntityBuilder : Builder, ICloakedBuilder
    {
        /// <summary>
        /// Both members take an index into the built array, so they are valid only after the object
        /// at that index has been added.
        /// </summary>
        public abstract long[] GetObjectIds(int index);

        public abstract void MakeCloaked(int index);
    }
}
