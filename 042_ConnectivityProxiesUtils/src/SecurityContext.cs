using System;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// The signed-in state a client passes to the web service proxies: user id, ticket and the
	/// remote host (server[:port]) the services are called on.
	/// </summary>
	public class SecurityContext
	{
		private long m_userId;
		private string m_ticket;
		private string m_remoteHost;

		public SecurityContext(long userId, string ticket, string remoteHost)
		{
			m_userId = userId;
			m_ticket = ticket;
			m_remoteHost = remoteHost;
		}

		public long UserID
		{
			get { return m_userId; }
		}

		public string Ticket
		{
			get { return m_ticket; }
		}

		public string RemoteHost
		{
			get { return m_remoteHost; }
		}

		/// <summary>
		/// Takes over the values of another context (a new sign-in), so holders of this instance see them.
		/// </summary>
		public void Update(SecurityContext context)
		{
			m_userId = context.m_userId;
			m_ticket = context.m_ticket;
			m_remoteHost = context.m_remoteHost;
		}
	}
}
