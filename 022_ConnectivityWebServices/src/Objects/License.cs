/*
 * Converts server-side licenses into objects that carry only an id and a name as XML attributes,
 * one at a time or a whole list at once.
 */
using System.Collections;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using System.Security.Principal;
using System.Runtime.CompilerServices;
using Connectivity.Core.Util;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("License")]
	public	class License
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public long m_id;

		[System.Xml.Serialization.XmlAttribute(AttributeName="Name")]
		public string m_name;
		
		public License()
		{
		}

		public License(Connectivity.Core.Objects.License license)
		{
			if ((license == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.License));
			m_id = license.Id;
			m_name = license.Name;
		}

		static public License[] ToArray(ArrayList licenses)
		{
			// An empty list yields null rather than an empty array. A null list is not checked,
			// and a null item throws XmlSerializeException in the constructor.
			if (licenses.Count == 0)
				return null;

			License[] results = new License[licenses.Count];

			for (int counter = 0; counter < licenses.Count; counter++)
			{
				results[counter] = new License((Connectivity.Core.Objects.License)licenses[counter]);
			}

			return results;
		}
	}
}
