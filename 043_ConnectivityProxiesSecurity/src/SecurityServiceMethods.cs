using System;
using System.Collections.Generic;
using Connectivity.Proxies.Security.SecurityServiceProxy;
using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Security
{
	/// <summary>
	/// Calls of the security service (SecurityService.asmx) under a SecurityContext. A sign-in made
	/// here is remembered: when the server later refuses its ticket, the calls made through
	/// SyncWebService sign in again, update the context in place and raise ReSignInCompleted.
	/// </summary>
	public class SecurityServiceMethods
	{
		private class Credentials
		{
			public string UserName;
			public string Password;
			public string KnowledgeVault;
		}

		private static Dictionary<SecurityContext, Credentials> s_signIns = new Dictionary<SecurityContext, Credentials>();

		/// <summary>
		/// Raised after a context was signed in again; e.SecurityContext holds the new ticket.
		/// </summary>
		public static event EventHandler<ReSignInEventArgs> ReSignInCompleted;

		static public SecurityService GetService(SecurityContext secCtxt)
		{
			SecurityService service = new SecurityService(secCtxt);
			service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, secCtxt.RemoteHost);
			service.Timeout = SecurityUtilities.GetWebMethodTimeout(service.Timeout);
			service.SecurityHeaderValue = new SecurityHeader();
			service.UpdateSecurityHeaderValue();
			return service;
		}

		/// <summary>
		/// Signs in to the vault on host ("server" or "server:port"), or to the server alone when no
		/// vault is given, and returns the session's context.
		/// </summary>
		static public SecurityContext SignIn(string host, string userName, string password, string knowledgeVault)
		{
			SecurityContext secCtxt = SignInContext(host, userName, password, knowledgeVault);
			Credentials credentials = new Credentials();
			credentials.UserName = userName;
			credentials.Password = password;
			credentials.KnowledgeVault = knowledgeVault;
			lock (s_signIns)
			{
				s_signIns[secCtxt] = credentials;
				SyncWebService.ReSignIn = ReSignIn;
			}
			return secCtxt;
		}

		/// <summary>
		/// Ends the session on the server; it is not signed in again.
		/// </summary>
		static public void SignOut(SecurityContext secCtxt)
		{
			lock (s_signIns)
				s_signIns.Remove(secCtxt);
			GetService(secCtxt).SignOut();
		}

		static public ACL UpdateACL(SecurityContext secCtxt, long entityId, ACE[] entries)
		{
			return (ACL)new SyncWebService(GetService(secCtxt)).CallMethod("UpdateACL", entityId, entries);
		}

		static public SecRestric[] GetACLUpdateRestrictions(SecurityContext secCtxt, long entityId, ACE[] entries)
		{
			return (SecRestric[])new SyncWebService(GetService(secCtxt)).CallMethod("GetACLUpdateRestrictions", entityId, entries);
		}

		static public ACL[] GetACLsByEntityIds(SecurityContext secCtxt, long[] entityIds)
		{
			return (ACL[])new SyncWebService(GetService(secCtxt)).CallMethod("GetACLsByEntityIds", entityIds);
		}

		static public AccessPermisAndGrp GetAllAccessPermissionsAndGroups(SecurityContext secCtxt)
		{
			return (AccessPermisAndGrp)new SyncWebService(GetService(secCtxt)).CallMethod("GetAllAccessPermissionsAndGroups");
		}

		private static SecurityContext SignInContext(string host, string userName, string password, string knowledgeVault)
		{
			SecurityService service = new SecurityService();
			service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, host);
			service.Timeout = SecurityUtilities.GetWebMethodTimeout(service.Timeout);
			if (String.IsNullOrEmpty(knowledgeVault))
				service.SignIn2(userName, password);
			else
				service.SignIn(userName, password, knowledgeVault);
			return new SecurityContext(service.SecurityHeaderValue.UserId, service.SecurityHeaderValue.Ticket, host);
		}

		/// <summary>
		/// Signs the expired context in again with the credentials of its sign-in.
		/// </summary>
		private static bool ReSignIn(SecurityContext expired)
		{
			Credentials credentials;
			lock (s_signIns)
			{
				if (!s_signIns.TryGetValue(expired, out credentials))
					return false;
			}
			expired.Update(SignInContext(expired.RemoteHost, credentials.UserName, credentials.Password, credentials.KnowledgeVault));
			EventHandler<ReSignInEventArgs> handler = ReSignInCompleted;
			if (handler != null)
				handler(null, new ReSignInEventArgs(expired));
			return true;
		}
	}
}
