using System.Collections;

namespace Connectivity.Application.VaultBase
{
	/// <summary>
	/// A plug-in of the vault client: initialized at start, asked for its explorer object types,
	/// navigation items and administration tabs, told when loading is complete and uninitialized
	/// at exit.
	/// </summary>
	public interface IVaultApplicationBasePlugin
	{
		void Initialize();
		ArrayList ExplorerObjectTypes { get; }
		ArrayList NavigationItems { get; }
		ArrayList AdministrationTabs { get; }
		void LoadComplete();
		void Uninitialize();
	}
}
