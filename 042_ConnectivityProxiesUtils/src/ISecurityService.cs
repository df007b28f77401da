using System;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// A web service proxy that carries a SecurityContext and sends it as its security header.
	/// </summary>
	public interface ISecurityService
	{
		/// <summary>
		/// The context the proxy's calls are made under.
		/// </summary>
		SecurityContext SecurityContext { get; }

		/// <summary>
		/// Fills the proxy's security header from its SecurityContext.
		/// </summary>
		void UpdateSecurityHeaderValue();
	}
}
