/*
 * Builds a display name from first and last parts, skipping null or empty ones and adding one
 * space only when both are present.
 */
namespace Connectivity.Core.Job.EventMonitor
{
	public class Utilities
	{
		private Utilities() {} //static methods only
 
		public static string FormattedUserName(string first, string last)
		{
			string firstAndLast = string.Empty;
 
			if(first != null && first.Length > 0)
			{
				firstAndLast += first;
			}
			if (last != null && last.Length > 0)
			{
				if(first != null && first.Length > 0)
				{
					firstAndLast += " ";
				}
				firstAndLast += last;
			}
			return firstAndLast;
		}
	}
}
