/*
 * Supplies the component service with its component objects: the explicit IFactory.Create hands
 * back a ProductComponent built from the caller's server state and service.
 */
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
	/// <summary>Makes the component service's components as ProductComponents (explorer objects).</summary>
	public class ComponentFactory : Factory, Connectivity.Services.Component.Component.IFactory
	{
		Connectivity.Services.Component.Component Connectivity.Services.Component.Component.IFactory.Create(ServerState serverState, Connectivity.Services.Component.Components componentService)
		{
			return new ProductComponent(serverState, componentService);
		}
	}
}
