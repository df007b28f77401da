namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Builders that can drop an already cached entry so that no further reads are done for it.
    /// </summary>
    public interface ICloakedBuilder
    {
        // Remove the specified object from the Array.
        // Use Cloaked Builders in reading operations on a first-stage 
        // member object that is known to already be in the cache.
        // Using a special builder this way shortcircuits further
        // database activity that would have no effect.
        void MakeCloaked(int index);
    }
}
