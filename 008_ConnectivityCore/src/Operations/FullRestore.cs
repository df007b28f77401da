/*
 * Builds a restore from a backup source: the base Restore constructor takes the source first, then
 * the database and filestore destination folders are set.
 */
using System.Data.SqlClient;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;
using System.Management;

namespace Connectivity.Core.Operations
{
    /// <summary>
    /// A full restore from a backup source.
    /// </summary>
    public class FullRestore : Restore
    {
        public FullRestore(BackupSource source, string destinationDbFolder, string destinationFsFolder)
			: base(source)
        {
            // Both folder strings pass through as given, with no null or empty check in this
            // constructor.
            SetDestinationFolders(destinationDbFolder, destinationFsFolder);
        }
    }
}
