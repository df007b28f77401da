/*
 * Read-only interface exposing Total and Current as integer counts.
 */
namespace Connectivity.Core.Util
{
	public interface Progress
	{
		int Total
		{
			get;
		}
		int Current
		{
			get;
		}
	}
   
}
