/*
 * Converts a category between the engine's object and an XML-serializable form, in both
 * directions. The constructor copies the plain fields and walks the engine object's parts. Display
 * names go through LocalizedNameDictionary. Attribute entries become name/value pairs, and
 * parameters go through CategoryParameterList. Subcategories are built by recursing into the same
 * constructor, so a whole tree is copied. ToServiceObject walks the same shape back, and it resets
 * each subcategory's ParentInternalName to its enclosing category's InternalName.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// XML form of an engine Category: its names, icon, attributes, parameters and subcategories.
	/// </summary>
	[System.Xml.Serialization.XmlType("Category")]
	public class Category
	{
		/// <summary>
		/// A name and value of a category's (or category parameter's) attributes.
		/// </summary>
		public class CategoryAttribute
		{
			private string m_name;
			private string m_value;

			/// <summary>
			/// XmlSerializer needs a public parameterless constructor to create instances while
			/// reading XML.
			/// </summary>
			public CategoryAttribute()
			{
			}

			public CategoryAttribute(string name, string value)
			{
				m_name = name;
				m_value = value;
			}

			[System.Xml.Serialization.XmlAttribute("Name")]
			public string Name { get { return m_name; } set { m_name = value; } }

			[System.Xml.Serialization.XmlAttribute("Value")]
			public string Value { get { return m_value; } set { m_value = value; } }
		}

		private long m_id;
		private Guid m_internalName;
		private Guid m_parentInternalName;
		private string m_name;
		private string m_displayName;
		private LocalizedName[] m_displayNames;
		private byte[] m_icon;
		private CategoryAttribute[] m_attributes;
		private CategoryParameter[] m_parameters;
		private Category[] m_subCategories;

		/// <summary>
		/// XmlSerializer uses this parameterless constructor while deserializing, and it leaves
		/// every field at its default.
		/// </summary>
		public Category()
		{
		}

		public Category(Connectivity.Content.Objects.Category svcObj)
		{
			// A null input throws here, while the reverse conversion returns null for a null
			// input.
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.Category));
			m_id = svcObj.Id;
			m_internalName = svcObj.InternalName;
			m_parentInternalName = svcObj.ParentInternalName;
			m_name = svcObj.Name;
			m_displayName = svcObj.DisplayName;
			// A null DisplayNames stays null here instead of becoming an empty array.
			m_displayNames = svcObj.DisplayNames == null ? null : new LocalizedNameDictionary(svcObj.DisplayNames).ToArray();
			m_icon = svcObj.Icon;
			if (svcObj.Attributes != null)
			{
				ArrayList attributes = new ArrayList();
				// Each key and value is cast to string, so a non-string entry throws
				// InvalidCastException. Pairs keep the collection's enumeration order.
				foreach (DictionaryEntry entry in svcObj.Attributes)
					attributes.Add(new CategoryAttribute((string)entry.Key, (string)entry.Value));
				m_attributes = (CategoryAttribute[])attributes.ToArray(typeof(CategoryAttribute));
			}
			m_parameters = svcObj.Parameters == null ? null : new CategoryParameterList(svcObj.Parameters).ToArray();
			if (svcObj.SubCategories != null)
			{
				// The array is sized from Count and filled by index, recursing once per level. A
				// null subcategory throws through the constructor's null check.
				m_subCategories = new Category[svcObj.SubCategories.Count];
				for (int i = 0; i < m_subCategories.Length; i++)
					m_subCategories[i] = new Category(svcObj.SubCategories[i]);
			}
		}

		/// <summary>
		/// Null maps to null. Attribute names are taken without regard to case (a repeat throws).
		/// </summary>
		public static Connectivity.Content.Objects.Category ToServiceObject(Category obj)
		{
			if (obj == null)
				return null;
			Connectivity.Content.Objects.Category svcObj = new Connectivity.Content.Objects.Category();
			svcObj.Id = obj.Id;
			svcObj.InternalName = obj.InternalName;
			// This is kept as given for the top category only. Each subcategory's copy is
			// overwritten in the loop below.
			svcObj.ParentInternalName = obj.ParentInternalName;
			svcObj.Name = obj.Name;
			svcObj.DisplayName = obj.DisplayName;
			// The dictionary is built and converted even when DisplayNames is null.
			LocalizedNameDictionary names = new LocalizedNameDictionary();
			names.Add(obj.DisplayNames);
			svcObj.DisplayNames = LocalizedNameDictionary.ToServiceObject(names);
			svcObj.Icon = obj.Icon;
			if (obj.Attributes != null)
			{
				// Attributes are added in array order to the collection exposed by the new engine
				// object.
				foreach (CategoryAttribute attribute in obj.Attributes)
					svcObj.Attributes.Add(attribute.Name, attribute.Value);
			}
			if (obj.Parameters != null)
			{
				foreach (CategoryParameter parameter in obj.Parameters)
					svcObj.Parameters.Add(CategoryParameter.ToServiceObject(parameter));
			}
			if (obj.SubCategories != null)
			{
				foreach (Category subCategory in obj.SubCategories)
				{
					Connectivity.Content.Objects.Category svcSub = ToServiceObject(subCategory);
					// Parentage comes from nesting, not from the XML value. If the parent's
					// InternalName is G and the child's XML says H, the child ends up with G.
					svcSub.ParentInternalName = svcObj.InternalName;
					svcObj.SubCategories.Add(svcSub);
				}
			}
			return svcObj;
		}

		[System.Xml.Serialization.XmlAttribute("Id")]
		public long Id { get { return m_id; } set { m_id = value; } }

		[System.Xml.Serialization.XmlAttribute("InternalName")]
		public Guid InternalName { get { return m_internalName; } set { m_internalName = value; } }

		[System.Xml.Serialization.XmlAttribute("ParentInternalName")]
		public Guid ParentInternalName { get { return m_parentInternalName; } set { m_parentInternalName = value; } }

		[System.Xml.Serialization.XmlAttribute("Name")]
		public string Name { get { return m_name; } set { m_name = value; } }

		[System.Xml.Serialization.XmlAttribute("DisplayName")]
		public string DisplayName { get { return m_displayName; } set { m_displayName = value; } }

		[System.Xml.Serialization.XmlArray("DisplayNames")]
		public LocalizedName[] DisplayNames { get { return m_displayNames; } set { m_displayNames = value; } }

		/// <summary>
		/// XmlSerializer writes a byte array as base64 text by default.
		/// </summary>
		[System.Xml.Serialization.XmlElement("Icon")]
		public byte[] Icon { get { return m_icon; } set { m_icon = value; } }

		[System.Xml.Serialization.XmlArray("Attributes")]
		public CategoryAttribute[] Attributes { get { return m_attributes; } set { m_attributes = value; } }

		[System.Xml.Serialization.XmlArray("Parameters")]
		public CategoryParameter[] Parameters { get { return m_parameters; } set { m_parameters = value; } }

		/// <summary>
		/// The type is recursive, so nested categories serialize as nested SubCategories elements.
		/// </summary>
		[System.Xml.Serialization.XmlArray("SubCategories")]
		public Category[] SubCategories { get { return m_subCategories; } set { m_subCategories = value; } }
	}
}
