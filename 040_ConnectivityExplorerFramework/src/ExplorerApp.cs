using Connectivity.Common;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// The explorer's application-wide services. This file holds the preferences and the
	/// application object; the other services are added beside it in further files of this
	/// partial class.
	/// </summary>
	public static partial class ExplorerApp
	{
		private static ExplorerApplication m_instance;

		/// <summary>
		/// The user's global preferences, the same object as CommonApp.GlobalPreferences.
		/// </summary>
		public static GlobalPreferences GlobalPreferences
		{
			get { return CommonApp.GlobalPreferences; }
		}

		public static ExplorerApplication Instance
		{
			get
			{
				if (m_instance == null)
					m_instance = new ExplorerApplication();
				return m_instance;
			}
		}
	}
}
