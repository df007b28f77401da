/*
 * Wraps a server-side security restriction, meaning its code and its parameter array, in a form
 * XML serialization can write. It also converts a whole restrictions collection at once.
 */
using System;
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
	/// <summary>
	/// This is the same class as Connectivity.Core.Objects.SecurityRestrictions but with a different namespace.
	/// </summary>
	/// <remarks>Thanks to this new class, this SecurityRestrictions can be serialized by ASP.net</remarks>

	[System.Xml.Serialization.XmlType("SecRestric")]
	public	class		SecurityRestriction
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Code")]
		public SecurityRestrictionCodes m_code;

		[System.Xml.Serialization.XmlElement(ElementName="ParamArray")]
		public object[] m_parameters;

		public SecurityRestriction()
		{
		}

		public SecurityRestriction(Connectivity.Core.Objects.SecurityRestriction restriction)
		{
			// The code is cast by numeric value between the server-side enum and
			// SecurityRestrictionCodes, so both must use the same numbers. The parameters array is
			// stored exactly as the server-side property returns it.
			m_code = (SecurityRestrictionCodes)restriction.Code;
			m_parameters = restriction.Parameters;
		}

		/// <summary>
		/// Null or empty input returns null. Otherwise the result has one slot per restriction, in
		/// order.
		/// </summary>
		static public SecurityRestriction[] ToClientSideArray(Connectivity.Core.Objects.SecurityRestrictions list)
		{
			if (list == null ||
				list.Count == 0)
			{
				return null;
			}

			SecurityRestriction[] results = new SecurityRestriction[list.Count];

			for (int counter = 0; counter < list.Count; counter++)
			{
				results[counter] = new SecurityRestriction((Connectivity.Core.Objects.SecurityRestriction)list[counter]);
			}

			return results;
		}
	}
}
