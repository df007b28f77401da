/*
 * Carries localized names between the service and XML. LocalizedName is one language and name
 * pair. LocalizedNameDictionary keeps such pairs in an inner service dictionary, which it fills
 * from a service object through its constructor or from arrays through Add. It empties them out
 * again into arrays through ToArray or into a new service dictionary through ToServiceObject.
 */
using System;
using System.Collections;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// A name in one language.
	/// </summary>
	[System.Xml.Serialization.XmlType("LocalizedName")]
	public class LocalizedName
	{
		private string m_languageId;
		private string m_name;

		public LocalizedName()
		{
		}

		public LocalizedName(string languageId, string name)
		{
			m_languageId = languageId;
			m_name = name;
		}

		[System.Xml.Serialization.XmlAttribute("LanguageId")]
		public string LanguageId { get { return m_languageId; } set { m_languageId = value; } }

		[System.Xml.Serialization.XmlAttribute("Name")]
		public string Name { get { return m_name; } set { m_name = value; } }
	}

	/// <summary>
	/// XML form of an engine LocalizedNameDictionary: names by language, a language once.
	/// </summary>
	public class LocalizedNameDictionary
	{
		/// <summary>
		/// Created eagerly, so an instance built with the parameterless constructor converts to an
		/// empty array rather than null.
		/// </summary>
		private Connectivity.Content.Objects.LocalizedNameDictionary m_names = new Connectivity.Content.Objects.LocalizedNameDictionary();

		public LocalizedNameDictionary()
		{
		}

		public LocalizedNameDictionary(Connectivity.Content.Objects.LocalizedNameDictionary svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.LocalizedNameDictionary));
			// Each entry is read as a DictionaryEntry and cast to string, so keys are language ids
			// and values are names.
			foreach (DictionaryEntry entry in svcObj)
				m_names.Add((string)entry.Key, (string)entry.Value);
		}

		public LocalizedName[] ToArray()
		{
			// The array is sized from Count before enumeration, and the enumeration order decides
			// the element order.
			LocalizedName[] names = new LocalizedName[m_names.Count];
			int i = 0;
			foreach (DictionaryEntry entry in m_names)
				names[i++] = new LocalizedName((string)entry.Key, (string)entry.Value);
			return names;
		}

		/// <summary>
		/// Adds the names (null adds none); a language already there throws ArgumentException.
		/// </summary>
		public void Add(LocalizedName[] names)
		{
			if (names == null)
				return;
			foreach (LocalizedName name in names)
				m_names.Add(name.LanguageId, name.Name);
		}

		public static Connectivity.Content.Objects.LocalizedNameDictionary ToServiceObject(LocalizedNameDictionary obj)
		{
			if (obj == null)
				return null;
			Connectivity.Content.Objects.LocalizedNameDictionary names = new Connectivity.Content.Objects.LocalizedNameDictionary();
			// Reads obj's private store directly. The result is a new dictionary, so later Add
			// calls on obj do not change it.
			foreach (DictionaryEntry entry in obj.m_names)
				names.Add((string)entry.Key, (string)entry.Value);
			return names;
		}
	}
}
