/*
 * True when the text is null or has no characters.
 */
namespace Connectivity.Common.Utils
{
	public class StringUtils
	{
		public static bool IsNullOrEmpty(string text)
		{
			return text == null || text.Length == 0;
		}
	}
}
