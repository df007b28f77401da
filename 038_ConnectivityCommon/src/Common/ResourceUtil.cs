using System;
using System.Reflection;
using System.Resources;

namespace Connectivity.Common
{
	/// <summary>
	/// Reads the strings of one embedded string table. A name the table lacks, or a table that is
	/// not embedded, gives the name itself, so a caller always has text to show.
	/// </summary>
	public class ResourceUtil
	{
		private ResourceManager m_resources;

		public ResourceUtil(string baseName, Assembly assembly)
		{
			m_resources = new ResourceManager(baseName, assembly);
		}

		/// <summary>
		/// The table "&lt;assembly name&gt;.Strings" of the assembly.
		/// </summary>
		public ResourceUtil(Assembly assembly)
			: this(assembly.GetName().Name + ".Strings", assembly)
		{
		}

		public string GetString(string name)
		{
			string value = null;
			try
			{
				value = m_resources.GetString(name);
			}
			catch (MissingManifestResourceException)
			{
			}
			return (value == null) ? name : value;
		}

		public string Format(string name, params object[] args)
		{
			return String.Format(GetString(name), args);
		}

		/// <summary>
		/// Puts text in double quotes, as a command line argument.
		/// </summary>
		public static string DoubleQuote(string text)
		{
			return "\"" + text + "\"";
		}
	}
}
