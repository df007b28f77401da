using System;
using System.Collections;
using System.Collections.Generic;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// The file-type extension handlers. Each is registered with the file extensions it is
	/// preferred for (none: any file) and its command lookup; a lookup gives a new command
	/// handler or null. GetCommandHandler returns the handlers that answer, the preferred one
	/// first, and the default handler's last, so it is never empty once a default is set.
	/// </summary>
	public class ExtHandlerManager
	{
		private class Registration
		{
			public string[] Extensions;
			public Func<string, string, string, object> Lookup;
		}

		private readonly List<Registration> m_handlers = new List<Registration>();
		private Func<string, object> m_default;

		public void Register(string[] extensions, Func<string, string, string, object> getCommandHandler)
		{
			Registration registration = new Registration();
			registration.Extensions = extensions ?? new string[0];
			registration.Lookup = getCommandHandler;
			m_handlers.Add(registration);
		}

		public void SetDefault(Func<string, object> getDefaultCommandHandler)
		{
			m_default = getDefaultCommandHandler;
		}

		public object[] GetCommandHandler(string command, string fileName, string fileClass)
		{
			string extension = string.IsNullOrEmpty(fileName) ? string.Empty : System.IO.Path.GetExtension(fileName).ToLowerInvariant();
			ArrayList result = new ArrayList();
			foreach (bool preferred in new bool[] { true, false })
			{
				foreach (Registration registration in m_handlers)
				{
					bool matches = Array.IndexOf(registration.Extensions, extension) >= 0;
					if (preferred != matches)
						continue;
					if (!preferred && registration.Extensions.Length > 0 && extension.Length > 0)
						continue;
					object handler = Ask(() => registration.Lookup(command, fileName, fileClass));
					if (handler != null)
						result.Add(handler);
				}
			}
			if (m_default != null)
			{
				object handler = Ask(() => m_default(command));
				if (handler != null)
					result.Add(handler);
			}
			return result.ToArray();
		}

		/// <summary>A handler's answer; a handler that throws (its host library missing) gives none.</summary>
		private static object Ask(Func<object> lookup)
		{
			try
			{
				return lookup();
			}
			catch (Exception ex)
			{
				System.Diagnostics.Trace.WriteLine("Extension handler: " + ex.Message);
				return null;
			}
		}
	}

	public partial class ExplorerApplication
	{
		private readonly ExtHandlerManager m_extHandlerManager = new ExtHandlerManager();

		public ExtHandlerManager ExtHandlerManager
		{
			get { return m_extHandlerManager; }
		}
	}
}
