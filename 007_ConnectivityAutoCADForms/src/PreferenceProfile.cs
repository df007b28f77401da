using System.Windows.Forms;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// Class to handle profiles in Preferences.
	/// By using prefix class, don't have to change rest of code that references preferences.
	/// </summary>
	public class PreferenceProfile
	{
		private static string m_CurrentVersion = "";
		private static string m_CurrentProfile = "";

		public static string CurrentVersion
		{
			set { m_CurrentVersion = value; }
		}

		public static string CurrentProfile
		{
			set { m_CurrentProfile = value; }
		}

		public static string PrefixCatWithVersionAndProfile(string strCat)
		{
			// With version "V1" and profile "P2", "Cat" gives "V1.P2.Cat". If neither is set it
			// gives "..Cat".
			return m_CurrentVersion + "." + m_CurrentProfile + "." + strCat;
		}

		public static bool VersionAndProfileFilled()
		{
			// True only when both were set to non-empty strings.
			return (m_CurrentVersion.Length > 0) && (m_CurrentProfile.Length > 0);
		}
	}
}
