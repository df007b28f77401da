using System;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using System.Collections;
using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Client-side vault record for XML serialization.
	/// </summary>
	[System.Xml.Serialization.XmlType("KnowledgeVault")]
	public class KnowledgeVault
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName = "Id")]
		public long m_id;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "Name")]
		public string m_name;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "NtfsRoot")]
		public string m_ntfsRoot;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "CreateUserId")]
		public long m_createUser;

		/// <summary>
		/// A vault built by the parameterless constructor, or deserialized without a CreateDate
		/// attribute, keeps the local time at construction.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute(AttributeName = "CreateDate")]
		public DateTime m_createDate = DateTime.Now;

		public KnowledgeVault()
		{
		}
		public KnowledgeVault(Connectivity.Core.Objects.KnowledgeVault vault)
		{
			if ((vault == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.KnowledgeVault));
			
			m_id = vault.Id;
			// The Name attribute carries the vault's DatabaseName.
			m_name = vault.DatabaseName;
			m_ntfsRoot = vault.NTFSRoot;
			m_createDate = vault.CreateDate;
			m_createUser = vault.CreateUser;
		}
		/// <summary>
		/// This method converts an ArrayList of knowledgevaults to a client-side array knowledgeVault.
		/// </summary>
		/// <param name="knowledgeVaults">An array of knowledgevaults to convert to a client-side array.</param>
		/// <returns>An array of client-side knowledgeVaults. If was passed to the method a knowledgeVaults is null or empty the method returns null.</returns>
		static public KnowledgeVault[] ToArray(ArrayList knowledgeVaults)
		{
			if (knowledgeVaults == null ||
				knowledgeVaults.Count == 0)
			{
				return null;
			}

			KnowledgeVault[] results = new KnowledgeVault[knowledgeVaults.Count];

			for (int counter = 0; counter < knowledgeVaults.Count; counter++)
			{
				// Null entries stay null at the same index, so output positions match the input.
				// Most other converters here throw on a null element instead.
				if (knowledgeVaults[counter] == null)
				{
					results[counter] = null;
				}
				else
				{
					results[counter] = new KnowledgeVault((Connectivity.Core.Objects.KnowledgeVault)knowledgeVaults[counter]);
				}
			}

			return results;
		}
	}
}
