using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Security.SecurityServiceProxy
{
	/// <summary>
	/// The security service client under a SecurityContext: its header carries the context's user and ticket.
	/// </summary>
	public partial class SecurityService : ISecurityService
	{
		private SecurityContext m_securityContext;

		public SecurityService(SecurityContext securityContext) : this()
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
