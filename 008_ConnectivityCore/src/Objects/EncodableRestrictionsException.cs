/*
 * Specializes the generic restriction types for security checks and adds an exception that carries
 * a Restrictions set. The set travels through serialization and into the SOAP fault detail.
 * SecurityRestriction keeps its enum code in the base long Code.
 * EncodableSecurityRestrictionsException fixes the error code to
 * SecurityErrCodes.RestrictionsOccurred.
 */
using System;
using System.Xml;
using System.Diagnostics;
using System.Resources;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;
using Connectivity.Core.Security;

namespace Connectivity.Core.Objects
{
	[Serializable]
	public class SecurityRestriction : Restriction
	{
		public SecurityRestriction(SecurityRestrictionCodes code, long offendingEntityId, params object[] paramList)
			: base((int)code, offendingEntityId, paramList)
		{
		}
		/// <summary>
		/// Hides the inherited Code field, so code holding a plain Restriction reference still
		/// reads the raw long.
		/// </summary>
		public SecurityRestrictionCodes Code
		{
			get
			{
				return (SecurityRestrictionCodes)base.Code;
			}
		}
	}

	[Serializable]
	public class SecurityRestrictions : Restrictions
	{
		public SecurityRestrictions()
		{
		}
	}
}

namespace Connectivity.Core.Exceptions
{
	[Serializable]
	public abstract class EncodableRestrictionsException : EncodableException
	{
		public Restrictions m_restrictions;
		public EncodableRestrictionsException(Enum errCode, Restrictions restrictions)
			: base(errCode)
		{
			m_restrictions = restrictions;
		}
		// A service call hands its exception back serialized (Mono remoting), restrictions included.
		protected EncodableRestrictionsException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
			m_restrictions = (Restrictions)info.GetValue("_restrictions", typeof(Restrictions));
		}
		/// <summary>
		/// Stores the set under "_restrictions", the same key the serialization constructor reads
		/// back, so the two must change together.
		/// </summary>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("_restrictions", m_restrictions);
		}
		/// <summary>
		/// After the base detail, writes one sl:restriction per entry with its code and one indexed
		/// sl:param per parameter. For example, code 3 with parameters "a" and 5 gives sl:code="3"
		/// and params at index 0 and 1 holding a and 5. OffendingMasterId is not written.
		/// </summary>
		protected override void WriteSoapDetailEncodedXml(System.Diagnostics.TraceSwitch traceSwitch, System.Xml.XmlTextWriter wtr)
		{
			base.WriteSoapDetailEncodedXml(traceSwitch, wtr); ;

			// Write restrictions
			wtr.WriteStartElement("sl:restrictions");
			foreach (Restriction rest in m_restrictions)
			{
				wtr.WriteStartElement("sl:restriction");
				// Convert.ToInt32 throws OverflowException for a Code outside the int range.
				wtr.WriteAttributeString("sl:code", Convert.ToInt32(rest.Code).ToString());
				for (int i = 0; i < rest.Parameters.Length; i++)
				{
					wtr.WriteStartElement("sl:param");
					wtr.WriteAttributeString("sl:index", i.ToString());
					wtr.WriteString(rest.Parameters[i].ToString());
					wtr.WriteEndElement();
				}
				wtr.WriteEndElement();
			}
			wtr.WriteEndElement();
		}
	}
}

namespace Connectivity.Core.Objects
{
	[Serializable]
	public class EncodableSecurityRestrictionsException : EncodableRestrictionsException
	{
		public EncodableSecurityRestrictionsException(SecurityRestrictions restrictions)
			: base(SecurityErrCodes.RestrictionsOccurred, restrictions)
		{
		}
		protected EncodableSecurityRestrictionsException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
	}
}
