using System;
using System.Net;
using Connectivity.Proxies.Security.SecurityServiceProxy;
using Connectivity.Proxies.Utils;

namespace Connectivity.Common.Vault
{
	/// <summary>
	/// Sign-in and sign-out through the server's security service (SecurityService.asmx): the
	/// security header it sends back becomes the connection's SecurityContext.
	/// </summary>
	public partial class VaultConnection
	{
		private SecurityContext m_securityContext;
		private Exception m_signInFailure;

		/// <summary>
		/// The signed-in session (user id, ticket, server); null while signed out.
		/// </summary>
		public SecurityContext SecurityContext
		{
			get { return m_securityContext; }
		}

		/// <summary>
		/// Why the last SignIn answered false when the server or the way to it refused (null otherwise).
		/// </summary>
		public Exception SignInFailure
		{
			get { return m_signInFailure; }
		}

		/// <summary>
		/// Signs in to the vault on server ("host" or "host:port"). An anonymous sign-in, allowed
		/// only with AllowAnonymousLogin, sends no user name or password. On success the login
		/// preferences take the values used (the password encrypted). A server that can't be reached
		/// or refuses answers false, its fault kept in SignInFailure.
		/// </summary>
		public bool SignIn(string userName, string password, string vaultName, string server, bool anonymous)
		{
			m_signInFailure = null;
			if (anonymous && !m_allowAnonymousLogin)
				return false;
			if (m_signedIn)
				SignOut();
			if (!DiscoverProxies(server))
				return false;

			SecurityService service = new SecurityService();
			service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, server);
			try
			{
				service.SignIn(anonymous ? String.Empty : userName, anonymous ? String.Empty : password, vaultName);
			}
			catch (Exception ex)
			{
				m_signInFailure = ex;
				return false;
			}
			SecurityHeader header = service.SecurityHeaderValue;
			m_securityContext = new SecurityContext(header.UserId, header.Ticket, server);
			m_signedIn = true;
			m_signedInAsAnonymous = anonymous;
			m_host = server;

			LoginPreferences.AppLoginPreference login = m_loginPreferences.CurrentLogin;
			login.UserName = anonymous ? String.Empty : userName;
			login.Password = anonymous ? String.Empty : Security.Encrypt(password);
			login.Server = server;
			login.VaultName = vaultName;
			login.Anonymous = anonymous;
			return true;
		}

		/// <summary>
		/// Ends the session on the server and forgets it. A server that can't be reached answers
		/// false, the session forgotten all the same.
		/// </summary>
		public bool SignOut()
		{
			if (!m_signedIn)
				return false;
			try
			{
				SecurityService service = new SecurityService();
				service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, m_securityContext.RemoteHost);
				SecurityHeader header = new SecurityHeader();
				header.UserId = m_securityContext.UserID;
				header.Ticket = m_securityContext.Ticket;
				service.SecurityHeaderValue = header;
				service.SignOut();
			}
			catch (WebException)
			{
				return false;
			}
			finally
			{
				m_securityContext = null;
				m_signedIn = false;
				m_signedInAsAnonymous = false;
				m_discovered.Clear();
			}
			return true;
		}
	}
}
