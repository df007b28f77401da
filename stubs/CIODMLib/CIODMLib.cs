// Stand-in for the Indexing Service administration COM library (CIODMLib): catalogs and scopes kept in memory.
using System;
using System.Collections.Generic;

namespace CIODMLib
{
	public interface IScopeAdm
	{
		string Path { get; }
		void SetLogonInfo(string logon, string password);
	}

	public interface ICatAdm
	{
		string CatalogName { get; }
		string CatalogLocation { get; }
		bool IsUpToDate { get; }
		object AddScope(string path, bool exclude, object logon, object password);
		object GetScopeByPath(string path);
		bool StartCatalog();
		bool StopCatalog();
		bool PauseCatalog();
		bool ContinueCatalog();
		bool IsCatalogRunning();
		bool IsCatalogPaused();
		bool IsCatalogStopped();
	}

	internal class ScopeAdm : IScopeAdm
	{
		private string m_path;
		private string m_logon;

		public ScopeAdm(string path, string logon)
		{
			m_path = path;
			m_logon = logon;
		}

		public string Path
		{
			get { return m_path; }
		}

		public void SetLogonInfo(string logon, string password)
		{
			m_logon = logon;
		}
	}

	internal class CatAdm : ICatAdm
	{
		private enum State { Stopped, Running, Paused }

		private readonly string m_name;
		private readonly string m_location;
		private readonly Dictionary<string, ScopeAdm> m_scopes = new Dictionary<string, ScopeAdm>(StringComparer.OrdinalIgnoreCase);
		private State m_state = State.Stopped;

		public CatAdm(string name, string location)
		{
			m_name = name;
			m_location = location;
		}

		public string CatalogName { get { return m_name; } }
		public string CatalogLocation { get { return m_location; } }
		public bool IsUpToDate { get { return m_state == State.Running; } }

		public object AddScope(string path, bool exclude, object logon, object password)
		{
			if (m_scopes.ContainsKey(path))
				throw new ArgumentException("Scope already exists: " + path);
			ScopeAdm scope = new ScopeAdm(path, logon as string);
			m_scopes.Add(path, scope);
			return scope;
		}

		public object GetScopeByPath(string path)
		{
			ScopeAdm scope;
			if (!m_scopes.TryGetValue(path, out scope))
				throw new ArgumentException("No such scope: " + path);
			return scope;
		}

		public bool StartCatalog() { m_state = State.Running; return true; }
		public bool StopCatalog() { m_state = State.Stopped; return true; }
		public bool PauseCatalog() { if (m_state == State.Running) m_state = State.Paused; return true; }
		public bool ContinueCatalog() { if (m_state == State.Paused) m_state = State.Running; return true; }
		public bool IsCatalogRunning() { return m_state == State.Running; }
		public bool IsCatalogPaused() { return m_state == State.Paused; }
		public bool IsCatalogStopped() { return m_state == State.Stopped; }
	}

	/// <summary>
	/// The indexing service of this machine: its catalogs (shared by all instances) and its state.
	/// </summary>
	public class AdminIndexServerClass
	{
		private static readonly List<CatAdm> s_catalogs = new List<CatAdm>();
		private static bool s_running;
		private static bool s_paused;
		private static bool s_enabled;
		private int m_cursor = -1;

		public object AddCatalog(string name, string location)
		{
			lock (s_catalogs)
			{
				if (Find(name) != null)
					throw new ArgumentException("Catalog already exists: " + name);
				CatAdm catalog = new CatAdm(name, location);
				s_catalogs.Add(catalog);
				return catalog;
			}
		}

		public void RemoveCatalog(string name, bool deleteDirectory)
		{
			lock (s_catalogs)
			{
				CatAdm catalog = Find(name);
				if (catalog == null)
					throw new ArgumentException("No such catalog: " + name);
				s_catalogs.Remove(catalog);
			}
		}

		public object GetCatalogByName(string name)
		{
			lock (s_catalogs)
			{
				CatAdm catalog = Find(name);
				if (catalog == null)
					throw new ArgumentException("No such catalog: " + name);
				return catalog;
			}
		}

		public bool FindFirstCatalog()
		{
			m_cursor = 0;
			lock (s_catalogs) return m_cursor < s_catalogs.Count;
		}

		public bool FindNextCatalog()
		{
			m_cursor++;
			lock (s_catalogs) return m_cursor < s_catalogs.Count;
		}

		public object GetCatalog()
		{
			lock (s_catalogs)
			{
				if (m_cursor < 0 || m_cursor >= s_catalogs.Count)
					throw new InvalidOperationException("No current catalog");
				return s_catalogs[m_cursor];
			}
		}

		public void EnableCI(bool enable) { s_enabled = enable; }
		public bool Start() { s_running = true; s_paused = false; return true; }
		public bool Stop() { s_running = false; s_paused = false; return true; }
		public bool Pause() { if (s_running) { s_running = false; s_paused = true; } return true; }
		public bool Continue() { if (s_paused) { s_paused = false; s_running = true; } return true; }
		public bool IsRunning() { return s_running; }
		public bool IsPaused() { return s_paused; }

		private static CatAdm Find(string name)
		{
			foreach (CatAdm catalog in s_catalogs)
			{
				if (string.Compare(catalog.CatalogName, name, StringComparison.OrdinalIgnoreCase) == 0)
					return catalog;
			}
			return null;
		}
	}
}
