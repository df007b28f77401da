/*
 * Callback that receives a Progress value exposing Total and Current counts.
 */
namespace Connectivity.Core.Util
{
    public delegate void OnProgressDelegate(Progress progress);
}
