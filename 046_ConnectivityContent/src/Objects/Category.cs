/*
 * Serializable data holders for a category tree and for the parameter tree of each category, with
 * no logic beyond typed storage. A Category holds its subcategories in a CategoryList and points
 * to its parent only by Guid. A CategoryParameter holds its children in a CategoryParameterList
 * and keeps a direct object reference back to its parent. Category creates its collections up
 * front. CategoryParameter leaves its collections null until a caller assigns them.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// A category of a domain: its internal name (a Guid), its name (unique in the domain), display
	/// names by language, icon, attributes, parameters and subcategories.
	/// </summary>
	[Serializable]
	public class Category
	{
		/// <summary>
		/// Numeric key, separate from the Guid internal name below. Both are stored with no check
		/// that they agree.
		/// </summary>
		private long m_id;
		private Guid m_internalName;
		private string m_name;
		/// <summary>
		/// A single already-resolved name, independent of m_displayNames: setting one never updates
		/// the other.
		/// </summary>
		private string m_displayName;
		/// <summary>
		/// Created empty so callers can add names, attributes, parameters and subcategories without
		/// a null check. A setter can still replace any of these with null.
		/// </summary>
		private LocalizedNameDictionary m_displayNames = new LocalizedNameDictionary();
		private byte[] m_icon;
		private StringDictionary m_attributes = new StringDictionary();
		private CategoryParameterList m_parameters = new CategoryParameterList();
		private CategoryList m_subCategories = new CategoryList();
		/// <summary>
		/// The parent is found by Guid, not held as an object, so a Category never references its
		/// parent instance.
		/// </summary>
		private Guid m_parentInternalName;

		public Category()
		{
		}

		public long Id
		{
			get { return m_id; }
			set { m_id = value; }
		}

		public Guid InternalName
		{
			get { return m_internalName; }
			set { m_internalName = value; }
		}

		public string Name
		{
			get { return m_name; }
			set { m_name = value; }
		}

		/// <summary>
		/// The display name in the language asked for.
		/// </summary>
		public string DisplayName
		{
			get { return m_displayName; }
			set { m_displayName = value; }
		}

		public LocalizedNameDictionary DisplayNames
		{
			get { return m_displayNames; }
			set { m_displayNames = value; }
		}

		public byte[] Icon
		{
			get { return m_icon; }
			set { m_icon = value; }
		}

		public StringDictionary Attributes
		{
			get { return m_attributes; }
			set { m_attributes = value; }
		}

		public CategoryParameterList Parameters
		{
			get { return m_parameters; }
			set { m_parameters = value; }
		}

		public CategoryList SubCategories
		{
			get { return m_subCategories; }
			set { m_subCategories = value; }
		}

		public Guid ParentInternalName
		{
			get { return m_parentInternalName; }
			set { m_parentInternalName = value; }
		}
	}

	/// <summary>
	/// A list of categories.
	/// </summary>
	[Serializable]
	public class CategoryList : CollectionBase
	{
		public CategoryList()
		{
		}

		/// <summary>
		/// Returns the zero-based position the category was stored at, as given by the underlying
		/// IList.
		/// </summary>
		public int Add(Category category)
		{
			return List.Add(category);
		}

		public Category this[int index]
		{
			// The cast assumes every stored item is a Category, which holds while items go in
			// through the typed Add.
			get { return (Category)List[index]; }
		}
	}

	/// <summary>
	/// A parameter of a category (a tree: a parameter may have subparameters).
	/// </summary>
	[Serializable]
	public class CategoryParameter
	{
		private long m_id;
		private Guid m_internalName;
		private Guid m_displayNameId;
		private string m_displayName;
		/// <summary>
		/// Unlike Category, none of the reference-type fields here are initialized, so
		/// DisplayNames, Attributes and SubParameters read as null until assigned.
		/// </summary>
		private LocalizedNameDictionary m_displayNames;
		private string m_type;
		private bool m_noIndex;
		private bool m_isOptional;
		private bool m_isModifier;
		private bool m_isLocalizable;
		private bool m_isDefinitionOnly;
		private Guid m_baseParamName;
		private StringDictionary m_attributes;
		private CategoryParameterList m_subParameters;
		/// <summary>
		/// Together with m_subParameters this links the tree both ways. Code that attaches a child
		/// must set both sides itself, because neither setter updates the other.
		/// </summary>
		private CategoryParameter m_parentCatParam;

		public CategoryParameter()
		{
		}

		public long Id
		{
			get { return m_id; }
			set { m_id = value; }
		}

		public Guid InternalName
		{
			get { return m_internalName; }
			set { m_internalName = value; }
		}

		public Guid DisplayNameId
		{
			get { return m_displayNameId; }
			set { m_displayNameId = value; }
		}

		public string DisplayName
		{
			get { return m_displayName; }
			set { m_displayName = value; }
		}

		public LocalizedNameDictionary DisplayNames
		{
			get { return m_displayNames; }
			set { m_displayNames = value; }
		}

		public string Type
		{
			get { return m_type; }
			set { m_type = value; }
		}

		public bool NoIndex
		{
			get { return m_noIndex; }
			set { m_noIndex = value; }
		}

		public bool IsOptional
		{
			get { return m_isOptional; }
			set { m_isOptional = value; }
		}

		public bool IsModifier
		{
			get { return m_isModifier; }
			set { m_isModifier = value; }
		}

		public bool IsLocalizable
		{
			get { return m_isLocalizable; }
			set { m_isLocalizable = value; }
		}

		public bool IsDefinitionOnly
		{
			get { return m_isDefinitionOnly; }
			set { m_isDefinitionOnly = value; }
		}

		public Guid BaseParamName
		{
			get { return m_baseParamName; }
			set { m_baseParamName = value; }
		}

		public StringDictionary Attributes
		{
			get { return m_attributes; }
			set { m_attributes = value; }
		}

		public CategoryParameterList SubParameters
		{
			get { return m_subParameters; }
			set { m_subParameters = value; }
		}

		/// <summary>
		/// The parameter this one is a subparameter of (null at the top).
		/// </summary>
		public CategoryParameter ParentCatParam
		{
			get { return m_parentCatParam; }
			set { m_parentCatParam = value; }
		}
	}

	/// <summary>
	/// A list of category parameters.
	/// </summary>
	[Serializable]
	public class CategoryParameterList : CollectionBase
	{
		public CategoryParameterList()
		{
		}

		/// <summary>
		/// Returns the index of the new item, as for CategoryList.Add.
		/// </summary>
		public int Add(CategoryParameter parameter)
		{
			return List.Add(parameter);
		}

		public CategoryParameter this[int index]
		{
			get { return (CategoryParameter)List[index]; }
		}
	}
}
