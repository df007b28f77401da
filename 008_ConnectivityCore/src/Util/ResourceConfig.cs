namespace Connectivity.Core.Util
{
	using System.Collections;
	using System.Configuration;
	using System.Xml;
	using System.Xml.Serialization;

	/// <summary>
	/// Configuration section handler for the resource handlers.
	/// </summary>
	public class ResourceConfig : IConfigurationSectionHandler
	{
		#region private variables

		private ArrayList	resourceinfo;
		private static ResourceConfig	m_instance;

		#endregion

		#region construction/initialization/cleanup

		public ResourceConfig()
		{
			this.resourceinfo = new ArrayList();
		}

		#endregion

		#region accessors

		public ArrayList	ResourceHandlers
		{
			get {return this.resourceinfo;}
		}

		public static ResourceConfig Instance()
		{
			if ( m_instance==null )
			{
				m_instance = ConfigServiceUtil.GetConfiguration("connectivity.core/resourcehandlers") as ResourceConfig;
			}
			return m_instance;
		}

		#endregion

		#region IConfigurationSectionHandler Members

		/// <summary>
		/// Implementation of the standard interface. Parse the configuration information into 
		/// objects
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="configContext"></param>
		/// <param name="section"></param>
		/// <returns></returns>
		public object Create(object parent, object configContext, XmlNode section)
		{
			XmlNodeList resList = section.SelectNodes("resourceinfo");
			// Iterate through the ResourceInfo objects that were serialized
			foreach ( XmlNode node in resList )
			{
				// Read ResourceInfo object from node object.
				XmlSerializer s = new XmlSerializer(typeof(ResourceInfo));
				ResourceInfo res = s.Deserialize(new XmlNodeReader(node)) as ResourceInfo;
				resourceinfo.Add(res.Value);
			}
			return this;
		}

		#endregion
	}


	[XmlRoot("resourceinfo")]
	public class ResourceInfo
	{
		[XmlAttribute("name")]
		public string Name = string.Empty;
		[XmlAttribute("value")]
		public string Value = string.Empty;
	}
}
