namespace Connectivity.Core.Util
{
    /// <summary>
    /// Defines methods related to installing valina service components.
    /// </summary>
    public interface IServiceInstall
    {
        /// <summary>
        /// Creates the schema associated with a given database.
        /// </summary>
        void CreateSchema();

        /// <summary>
        /// Loads stored procedures on db that don't already exist.
        /// </summary>
        void CreateStoredProcedures();

        /// <summary>
        /// Initialize system data.
        /// </summary>
        void InitializeMasterData();

        /// <summary>
        /// Initialize data associated with the knowledge vault and knowledge master databases.
        /// </summary>
        void InitializeData();
    }
}
