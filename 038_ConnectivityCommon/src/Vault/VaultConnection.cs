using System;
using System.Collections;
using System.Reflection;

namespace Connectivity.Common.Vault
{
	/// <summary>
	/// One connection to a vault server: the login preferences it signs in with, whether it is
	/// signed in, and which client proxies were found for the server. Proxies registered for
	/// discovery are looked for at each sign-in; a missing one that is required for sign-in
	/// makes the sign-in fail.
	/// </summary>
	public partial class VaultConnection
	{
		private class ProxyDiscovery
		{
			public string AssemblyName;
			public string ClassName;
			public bool RequiredForSignin;

			public ProxyDiscovery(string assemblyName, string className, bool requiredForSignin)
			{
				AssemblyName = assemblyName;
				ClassName = className;
				RequiredForSignin = requiredForSignin;
			}
		}

		/// <summary>
		/// Registered by VaultCommon.Initialize for every connection.
		/// </summary>
		private static ArrayList s_commonDiscoveries = new ArrayList();

		private LoginPreferences m_loginPreferences;
		private ArrayList m_discoveries = new ArrayList();
		private Hashtable m_discovered = new Hashtable();
		private bool m_allowAnonymousLogin = false;
		private string m_anonymousLoginDlgCheckText = String.Empty;
		private bool m_signedIn = false;
		private bool m_signedInAsAnonymous = false;
		private string m_host = String.Empty;

		public VaultConnection(LoginPreferences loginPreferences)
		{
			m_loginPreferences = loginPreferences;
		}

		public LoginPreferences LoginPreferences
		{
			get { return m_loginPreferences; }
		}

		/// <summary>
		/// Whether the login dialog offers the read-only anonymous sign-in.
		/// </summary>
		public bool AllowAnonymousLogin
		{
			get { return m_allowAnonymousLogin; }
			set { m_allowAnonymousLogin = value; }
		}

		/// <summary>
		/// The text of the login dialog's anonymous check box.
		/// </summary>
		public string AnonymousLoginDlgCheckText
		{
			get { return m_anonymousLoginDlgCheckText; }
			set { m_anonymousLoginDlgCheckText = value; }
		}

		public bool IsSignedIn()
		{
			return m_signedIn;
		}

		public bool IsSignedInAsAnonymous()
		{
			return m_signedIn && m_signedInAsAnonymous;
		}

		internal static void RegisterCommonProxyDiscovery(string assemblyName, string className, bool requiredForSignin)
		{
			foreach (ProxyDiscovery discovery in s_commonDiscoveries)
			{
				if (discovery.AssemblyName == assemblyName && discovery.ClassName == className)
					return;
			}
			s_commonDiscoveries.Add(new ProxyDiscovery(assemblyName, className, requiredForSignin));
		}

		/// <summary>
		/// Adds a proxy to look for at sign-in; while signed in it is looked for at once.
		/// </summary>
		public void RegisterProxyDiscovery(string assemblyName, string className, bool requiredForSignin)
		{
			m_discoveries.Add(new ProxyDiscovery(assemblyName, className, requiredForSignin));
			if (m_signedIn)
				DiscoverProxy(assemblyName, className, m_host);
		}

		/// <summary>
		/// Takes back one registration made with the same values.
		/// </summary>
		public void UnregisterProxyDiscovery(string assemblyName, string className, bool requiredForSignin)
		{
			foreach (ProxyDiscovery discovery in m_discoveries)
			{
				if (discovery.AssemblyName == assemblyName && discovery.ClassName == className && discovery.RequiredForSignin == requiredForSignin)
				{
					m_discoveries.Remove(discovery);
					return;
				}
			}
		}

		public bool IsProxyDiscovered(string assemblyName, string className)
		{
			return m_discovered.ContainsKey(DiscoveryKey(assemblyName, className));
		}

		/// <summary>
		/// Looks for the proxy class in its assembly. Returns null when it is found (and records
		/// it as discovered for host), else what went wrong.
		/// </summary>
		public Exception DiscoverProxy(string assemblyName, string className, string host)
		{
			string key = DiscoveryKey(assemblyName, className);
			m_discovered.Remove(key);
			try
			{
				Assembly assembly = Assembly.Load(assemblyName);
				Type type = assembly.GetType(className, true);
				m_discovered[key] = host;
				return null;
			}
			catch (Exception ex)
			{
				return ex;
			}
		}

		/// <summary>
		/// Looks for every registered proxy on host; false when a proxy required for sign-in is
		/// missing.
		/// </summary>
		private bool DiscoverProxies(string host)
		{
			m_discovered.Clear();
			bool allRequired = true;
			ArrayList discoveries = new ArrayList(s_commonDiscoveries);
			discoveries.AddRange(m_discoveries);
			foreach (ProxyDiscovery discovery in discoveries)
			{
				Exception failure = DiscoverProxy(discovery.AssemblyName, discovery.ClassName, host);
				if (failure != null && discovery.RequiredForSignin)
					allRequired = false;
			}
			return allRequired;
		}

		private static string DiscoveryKey(string assemblyName, string className)
		{
			return assemblyName + "|" + className;
		}
	}
}
