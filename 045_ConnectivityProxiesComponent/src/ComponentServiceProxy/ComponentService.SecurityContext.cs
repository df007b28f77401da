using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Component.ComponentServiceProxy
{
	/// <summary>
	/// The component service client under a SecurityContext: its header carries the context's user and ticket.
	/// </summary>
	public partial class ComponentService : ISecurityService
	{
		private SecurityContext m_securityContext;

		public ComponentService(SecurityContext securityContext) : this()
		{
			m_securityContext = securityContext;
		}

		public SecurityContext SecurityContext
		{
			get { return m_securityContext; }
		}

		public void UpdateSecurityHeaderValue()
		{
			if (m_securityContext == null)
				return;
			if (SecurityHeaderValue == null)
				SecurityHeaderValue = new SecurityHeader();
			SecurityHeaderValue.UserId = m_securityContext.UserID;
			SecurityHeaderValue.Ticket = m_securityContext.Ticket;
		}
	}
}
