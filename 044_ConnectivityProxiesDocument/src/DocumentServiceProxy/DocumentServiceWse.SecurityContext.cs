using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Document.DocumentServiceProxy
{
	/// <summary>
	/// The document service client under a SecurityContext: its header carries the context's user and ticket.
	/// </summary>
	public partial class DocumentServiceWse : ISecurityService
	{
		private SecurityContext m_securityContext;

		public DocumentServiceWse(SecurityContext securityContext) : this()
		{
			m_securityContext = securityContext;
		}

		public SecurityContext SecurityContext
		{
			get { return m_securityContext; }
		}

		/// <summary>
		/// Fills the security header (set by the caller) from the SecurityContext.
		/// </summary>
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
