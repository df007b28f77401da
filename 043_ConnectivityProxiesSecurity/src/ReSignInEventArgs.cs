using System;
using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Security
{
	/// <summary>
	/// Tells that a context was signed in again: it holds the new ticket.
	/// </summary>
	public class ReSignInEventArgs : EventArgs
	{
		private SecurityContext m_securityContext;

		public ReSignInEventArgs(SecurityContext securityContext)
		{
			m_securityContext = securityContext;
		}

		public SecurityContext SecurityContext
		{
			get { return m_securityContext; }
		}
	}
}
