/*
 * Carries a domain's id, name and hidden flag as XML attributes, copied from a
 * Connectivity.Content.Objects.Domain by the converting constructor. ToArray converts whole arrays
 * element by element. The parameterless constructor and the setters let the XML serializer build
 * instances.
 */
using System;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// XML form of an engine category Domain.
	/// </summary>
	[System.Xml.Serialization.XmlType("Domain")]
	public class Domain
	{
		private long m_id;
		private string m_name;
		private bool m_hidden;

		public Domain()
		{
		}

		public Domain(Connectivity.Content.Objects.Domain svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.Domain));
			m_id = svcObj.Id;
			m_name = svcObj.Name;
			m_hidden = svcObj.Hidden;
		}

		public static Domain[] ToArray(Connectivity.Content.Objects.Domain[] svcObjs)
		{
			// A null array throws at Length. A null element throws XmlSerializeException from the
			// constructor, so one bad entry fails the whole conversion.
			Domain[] ret = new Domain[svcObjs.Length];
			for (int i = 0; i < svcObjs.Length; i++)
				ret[i] = new Domain(svcObjs[i]);
			return ret;
		}

		[System.Xml.Serialization.XmlAttribute("Id")]
		public long Id { get { return m_id; } set { m_id = value; } }

		[System.Xml.Serialization.XmlAttribute("Name")]
		public string Name { get { return m_name; } set { m_name = value; } }

		[System.Xml.Serialization.XmlAttribute("Hidden")]
		public bool Hidden { get { return m_hidden; } set { m_hidden = value; } }
	}
}
