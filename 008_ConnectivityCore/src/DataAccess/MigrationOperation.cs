/*
 * Declares one operation that implementers run through a parameterless Execute with no result.
 */
namespace Connectivity.Core.DataAccess
{
    public interface MigrationOperation
    {
        void Execute();
    }
}
