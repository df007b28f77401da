/*
 * Defines an XML-serializable model of report templates. A TemplateCollection holds Template
 * elements, and each Template is a name plus a list of name/value Property attributes. The
 * collection can find, replace and append templates by their Name.
 */
using System;
using System.Xml.Serialization;


namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// This XmlRoot takes effect only when a Property is serialized on its own. Inside a Template,
	/// it is written as a "property" element, as set on Template.Properties.
	/// </summary>
	[
		XmlRoot("Template", Namespace="Connectivity.VaultPro.Configuration",IsNullable=false)
	]
	public class Property
	{
		/// <summary>
		/// Both fields start as empty strings, so a Property built with the parameterless
		/// constructor reports "" rather than null.
		/// </summary>
		private string m_name = string.Empty;
		private string m_value = string.Empty;

		public Property()
		{
		}

		public Property(string name, string value)
		{
			m_name = name;
			m_value = value;
		}

		[XmlAttribute("name", DataType="string")]
		public string Name
		{
			get { return m_name; }
			set { m_name = value; }
		}

		[XmlAttribute("value", DataType="string")]
		public string Value
		{
			get{ return m_value; }
			set { m_value = value; }
		}
	}

	[XmlRoot("Template", Namespace="Connectivity.VaultPro.Configuration",IsNullable=false)]
	public class Template
	{
		private Property[] m_properties;
		private string m_name = string.Empty;

		public Template(){}

		[XmlElement("property", IsNullable=true)]
		public Property[] Properties
		{
			get{ return m_properties; }
			set { m_properties = value; }
		}

		[XmlAttribute("name", DataType="string")]
		public string Name
		{
			get { return m_name; }
			set { m_name = value; }
		}
	}

	[XmlRoot("TemplateCollection", Namespace="Connectivity.VaultPro.Configuration",IsNullable=false)]
	public class TemplateCollection
	{
		private Template[] m_templates;

		public TemplateCollection(){}

		[XmlElement("template", IsNullable=true)]
		public Template[] Templates
		{
			get {	return m_templates;	}
			set { m_templates = value; }
		}

		public Template GetTemplateByName(string name)
		{
			// Returns the first template whose Name matches exactly, using case-sensitive Equals.
			// It returns null when the array is unset or nothing matches.
			if(m_templates != null)
			{
				foreach(Template tmplt in m_templates)
				{
					if(tmplt.Name.Equals(name))
					{
						return tmplt;
					}
				}
			}
			return null;
		}

		public bool UpdateTemplate(Template updatedTemplate)
		{
			bool res = false;
			// Replaces only the first template with the same Name and returns true. If no name
			// matches, it returns false and leaves the array unchanged; it does not append, so Add
			// is needed for that.
			if(m_templates != null && m_templates.Length > 0)
			{
				for(int i = 0 ; i < m_templates.Length ; i ++)
				{
					if(m_templates[i].Name == updatedTemplate.Name)
					{
						m_templates[i] = updatedTemplate;
						res = true;
						break;
					}
				}
			}
			return res;
		}

		// Adds the newTemplate at the end of the m_templates array
		public void Add(Template newTemplate)
		{
			// Each call copies into an array one slot longer; for example, 3 templates become 4,
			// with newTemplate at index 3. Names are not checked for duplicates, and the lookups
			// above see only the first of any duplicates.
			if(m_templates != null && m_templates.Length > 0)
			{
				Template[] templates = new Template[m_templates.Length + 1];
				m_templates.CopyTo(templates, 0);
				templates[m_templates.Length ] = newTemplate;
				m_templates = templates;
			}
			else
			{
				m_templates = new Template[1];
				m_templates[0] = newTemplate;;
			}
		}
	}
}
