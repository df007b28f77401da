/*
 * Models an XML document of per-vault change logs for serialization: ResourceChangeLogs is the
 * root, holding a list exposed as repeated ResourceChangeLog elements, each carrying a VaultName
 * attribute and repeated Change elements.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
	[Serializable]
	[XmlRoot("ResourceChangeLogs", Namespace="http://schemas.autodesk.com/msd/edm/ResourceChangeLog/2006-04-24")]
	public class ResourceChangeLogs
	{
		#region Constructors
		public ResourceChangeLogs()
		{
		}
		#endregion Constructors

		#region Properties
		[XmlElement("ResourceChangeLog")]
		public ResourceChangeLog[] ResourceChangeLogArray
		{
			get
			{
				// Returns a fresh array each call, so edits to the returned array never reach the
				// list; use Add or the setter instead.
				return m_changeLogs.ToArray();
			}
			set
			{
				// Setting replaces all entries; assigning null leaves the list empty rather than
				// null.
				m_changeLogs.Clear();
				if (value != null)
					m_changeLogs.AddRange(value);
			}
		}
		#endregion Properties

		#region Methods
		public void Add(ResourceChangeLog item)
		{
			m_changeLogs.Add(item);
		}
		#endregion Methods

		#region Private fields
		private List<ResourceChangeLog> m_changeLogs = new List<ResourceChangeLog>();
		#endregion Private fields
	}

	public class ResourceChangeLog
	{
		#region Constructors
		public ResourceChangeLog()
		{
		}

		public ResourceChangeLog(string vaultName, ResourceChange[] changes)
		{
			m_vaultName = vaultName;
			// The array is stored as given, not copied.
			m_changes = changes;
		}
		#endregion Constructors

		#region Properties
		[XmlAttribute("VaultName")]
		public string VaultName
		{
			get { return m_vaultName; }
			set { m_vaultName = value; }
		}
		[XmlElement("Change")]
		public ResourceChange[] ChangeArray
		{
			get { return m_changes; }
			set { m_changes = value; }
		}
		#endregion Properties

		#region Private fields
		private string m_vaultName;
		private ResourceChange[] m_changes;
		#endregion Private fields
	}
}
