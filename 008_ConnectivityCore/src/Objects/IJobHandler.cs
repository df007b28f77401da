namespace Connectivity.Core.Objects
{
    
    /// <summary>
    /// Defines properties of a plugin. 
    /// </summary>
    public interface IJobHandler
    {
        /// <summary>
        /// Gets the plugin identifier.
        /// </summary> 
        System.Guid Id { get; }

        /// <summary>
        /// Executes the plugin logic
        /// </summary>
        void Execute();
    }

}
