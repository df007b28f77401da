namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Partial cloaking for entries whose requisite may still need loading.
    /// </summary>
    public interface ISemiCloakedBuilder : ICloakedBuilder
    {
        // This one is for member objects with requisites.  
        // We don't know yet if we have (or might need) the requisite, 
        // so we can't do a full MakeCloaked.
        void MakeSemiCloaked(int index);
    }
}
