namespace Connectivity.Common.Vault
{
	/// <summary>
	/// Sets up what every vault connection of the application needs.
	/// </summary>
	public class VaultCommon
	{
		/// <summary>
		/// Makes the security client proxy, through which every sign-in goes, required for it.
		/// </summary>
		public static void Initialize()
		{
			VaultConnection.RegisterCommonProxyDiscovery("Connectivity.Proxies.Security", "Connectivity.Proxies.Security.SecurityServiceMethods", true);
		}
	}
}
