namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	///   Web object for Component Identity
	/// </summary>
	[System.Xml.Serialization.XmlType("CompIdent")]
	public class ComponentIdentity
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="UniqueId")]
		public string m_uniqueId;

		/// <summary>
		/// -1 marks an id never assigned; the default constructor used during deserialization keeps
		/// it when the attribute is absent.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public long m_id = -1;

		[System.Xml.Serialization.XmlAttribute(AttributeName="FileId")]
		public long m_fileId = -1;

		/// <summary>
		///   Default Constructor
		/// </summary>
		public ComponentIdentity()
		{
		}

		/// <summary>
		///   Constructor
		/// </summary>
		public ComponentIdentity(
			long id,
			long fileId,
			string uniqueId)
		{
			m_id = id;
			m_fileId = fileId;
			m_uniqueId = uniqueId;
		}

		/// <summary>
		///   Initializes the object
		/// </summary>
		public ComponentIdentity(
			Document.Objects.ComponentIdentity srvComponentIdentity)
		{
			Set(srvComponentIdentity);
		}

		/// <summary>
		///   Sets the object
		/// </summary>
		/// <param name="srvComponentIdentity" />
		public void Set(
			Document.Objects.ComponentIdentity srvComponentIdentity)
		{
			// A null server object is rejected with an exception instead of leaving the -1
			// defaults in place.
			if (srvComponentIdentity == null)
			{
				throw new XmlSerializeException(
					typeof(Document.Objects.ComponentIdentity));
			}
			m_id = srvComponentIdentity.Id;
			m_fileId = srvComponentIdentity.FileId;
			m_uniqueId = srvComponentIdentity.UniqueId;
		}

		/// <summary>
		///   Converts array of server objects to array of web objects
		/// </summary>
		/// <param name="srvComponentIdentities" />
		/// <returns></returns>
		public static ComponentIdentity[] ToArray(
			Document.Objects.ComponentIdentity[] srvComponentIdentities)
		{
			// Null or empty input gives null, not an empty array; a null element inside the input
			// throws from Set.
			ComponentIdentity[] webArr = null;
			if (srvComponentIdentities != null
				&& srvComponentIdentities.Length > 0)
			{
				int size = srvComponentIdentities.Length;
				webArr = new ComponentIdentity[size];
				for (int i=0; i<size; i++)
				{
					webArr[i] = new ComponentIdentity(srvComponentIdentities[i]);
				}
			}
			return webArr;
		}
	}
}
