using System;
using System.Collections;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// Names by language id; a language is there once.
	/// </summary>
	[Serializable]
	public class LocalizedNameDictionary : DictionaryBase
	{
		public LocalizedNameDictionary()
		{
		}

		/// <summary>
		/// Throws ArgumentException when the language is already there.
		/// </summary>
		public void Add(string languageId, string name)
		{
			Dictionary.Add(languageId, name);
		}

		public string this[string languageId]
		{
			get { return (string)Dictionary[languageId]; }
			set { Dictionary[languageId] = value; }
		}

		public bool Contains(string languageId)
		{
			return Dictionary.Contains(languageId);
		}

		/// <summary>
		/// The name in the language, else the one of its parent language ("de" for "de-AT"), else
		/// the default name.
		/// </summary>
		public string GetName(string languageId, string defaultName)
		{
			if (languageId != null && languageId.Length > 0)
			{
				if (Contains(languageId))
					return this[languageId];
				int dash = languageId.IndexOf('-');
				if (dash > 0 && Contains(languageId.Substring(0, dash)))
					return this[languageId.Substring(0, dash)];
			}
			return defaultName;
		}
	}
}
