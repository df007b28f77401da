/*
 * Copies a facility's name and display name into an object that writes both as XML attributes.
 * ToArray converts a whole list, one facility per slot.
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
	[System.Xml.Serialization.XmlType("Facility")]
	public class Facility
	{
		private string m_FacilityName;
		private string m_DisplayName;

		public Facility()
		{
		}

		public Facility(Connectivity.Core.Util.Facility facility)
		{
			// A null facility is rejected with XmlSerializeException naming the server-side type,
			// rather than producing an empty object.
			if ((facility == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Util.Facility));
			m_FacilityName = facility.Name;
			m_DisplayName = facility.DisplayName;
		}

		static public Facility[] ToArray(ArrayList facilities)
		{
			// The list must not be null. An empty list returns null, and any null item reaches the
			// constructor and throws.
			if (facilities.Count == 0)
				return null;

			Facility[] results = new Facility[facilities.Count];

			for (int counter = 0; counter < facilities.Count; counter++)
			{
				results[counter] = new Facility((Connectivity.Core.Util.Facility)facilities[counter]);
			}

			return results;
		}

		#region Properties
        [System.Xml.Serialization.XmlAttribute]
		public string Name
		{
			get	{ return m_FacilityName; }
			set { m_FacilityName = value; }
		}

        [System.Xml.Serialization.XmlAttribute]
		public string DisplayName
		{
			get { return m_DisplayName; }
			set { m_DisplayName = value;}
		}

		#endregion
	}
}
