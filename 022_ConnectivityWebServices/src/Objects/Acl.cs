/*
 * Converts server-side access control lists into a form XML serialization can write. Each list
 * keeps its id, and its entries are converted through ACE.ToClientSideArray.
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
	[System.Xml.Serialization.XmlType("ACL")]
	public class ACL
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public long m_aclId = 0;

		[System.Xml.Serialization.XmlArray(ElementName="ACEArray")]
		[System.Xml.Serialization.XmlArrayItem(ElementName="ACE")]
		public ACE[] m_aceList;

		public ACL()
		{
		}

		public ACL(long aclId, ACE[] aceList)
		{
			m_aclId = aclId;
			m_aceList = aceList;
		}

		public ACL(Connectivity.Core.Objects.ACL srvSideAcl)
		{
			m_aclId = srvSideAcl.Id;
			m_aceList = ACE.ToClientSideArray(srvSideAcl.Entries);
		}

		/// <summary>
		/// Null or empty input returns null, not an empty array. Otherwise the result has one slot
		/// per input item, in the same order.
		/// </summary>
		static public ACL[] ToClientSideArray(ArrayList srvSideArray)
		{
			if (srvSideArray == null ||
				srvSideArray.Count == 0 )
			{
				return null;
			}

			ACL[] results = new ACL[srvSideArray.Count];

			for (int counter = 0; counter < srvSideArray.Count; counter++)
			{
				// A null item becomes a null slot at the same index instead of being skipped, so
				// positions still match the input.
				if (srvSideArray[counter] == null)
				{
					results[counter] = null;
				}
				else
				{
					results[counter] = new ACL((Connectivity.Core.Objects.ACL)srvSideArray[counter]);
				}
			}

			return results;
		}
	}
}
