using System;

using Connectivity.Core.Database;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// This class implements MigrationOperation, and it performs a migration operation by executing the
    /// migration script that is provided with this class.  A migration script is one that is packaged with the component
    /// system, and located in the MigrateScripts directory.
    ///
    /// To use this class, simply make a new instance of it, passing in the name of the migration script you wish
    /// to run.  Add this new object as an operation to the migration plan, making sure that you install the operation in the correct segment.
    /// </summary>
    public class ScriptMigrationOperation : MigrationOperation
    {
        /// <summary>
        /// A script file name, resolved against the system migration scripts store when the
        /// operation runs.
        /// </summary>
        private string m_scriptName;

        /// <summary>
        /// The class constructor - it takes a name of a script to execute when executed
        /// </summary>
        /// <param name="scriptName">The name of the script in the MigrateScripts to run when this operation is executed</param>
        public ScriptMigrationOperation(string scriptName)
        {
            m_scriptName = scriptName;
        }

        /// <summary>
        /// This method simply runs the migration script.  It calls the static method ExecuteMigrationScript(), located
        /// below, and provides it with the script name.
        /// </summary>
        public void Execute( )
        {
            ExecuteMigrationScript(m_scriptName);
        }

        /// <summary>
        /// Runs the migration script with the given name from the migration scripts store.
        /// </summary>
        public static void ExecuteMigrationScript(string scriptname)
        {
            DatabaseConfiguration config = DatabaseConfiguration.Instance();

            // Path.Combine returns scriptname unchanged when it is rooted, so a full path bypasses
            // the store directory.
            string strPathToScript = System.IO.Path.Combine(config.SystemMigrateScriptsStore, scriptname);

            // Checking first gives a message that names the script instead of a lower-level file
            // error from the script runner.
            if (!System.IO.File.Exists(strPathToScript))
            {
                throw new Exception(string.Format("The migration script {0} could not be located and this operation could not be successfully executed.", scriptname));
            }

            // Migration scripts use the long command timeout, since they can run much longer than
            // ordinary commands.
            SQLScript.ExecuteScript(strPathToScript, config.Timeouts.LongCommand);
        }

    }
}
