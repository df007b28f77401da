using System;
using System.Collections;
using System.Collections.Specialized;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// A CategoryParameter to be loaded into Category object
	/// </summary>
	public class CategoryParameter
	{
		//****************************Constructor*******************************
		public CategoryParameter()
		{
			// XmlSerializer uses this constructor. Starting with an empty dictionary lets
			// LocalizedDisplayNames add into it. m_attributes already holds an empty
			// StringDictionary from its initializer.
			m_displayNames = new LocalizedNameDictionary();
		}

		/// <summary>
		/// Fills the object with the data from the input service object.
		/// </summary>
		/// <param name="svcCatParam">The service object to copy the data from.</param>
		public CategoryParameter(Connectivity.Content.Objects.CategoryParameter svcCatParam)
		{
			// Converting from the engine rejects null with XmlSerializeException, whereas
			// ToServiceObject maps null to null.
			if (svcCatParam == null)
				throw new XmlSerializeException(
					typeof(Connectivity.Content.Objects.CategoryParameter));

			m_type = svcCatParam.Type;
			
			// A null engine list stays null rather than becoming empty. SubParametersArray then
			// returns null, and no CategoryParameter elements are written.
			m_subCatParams = svcCatParam.SubParameters == null ? null : 
				new CategoryParameterList(svcCatParam.SubParameters);
			
			m_noIndex = svcCatParam.NoIndex;
			m_isOptional = svcCatParam.IsOptional;
			m_isModifier = svcCatParam.IsModifier;
			m_isLocalizable = svcCatParam.IsLocalizable;
			m_isDefOnly = svcCatParam.IsDefinitionOnly;
			m_internalName = svcCatParam.InternalName;
			m_id = svcCatParam.Id;
			m_displayName = svcCatParam.DisplayName;
			m_displayNameId = svcCatParam.DisplayNameId;

			// Null engine names leave m_displayNames null here, unlike the default constructor.
			// LocalizedDisplayNames then returns null, and its setter creates a dictionary when
			// needed.
			m_displayNames = svcCatParam.DisplayNames == null ? null :
				new LocalizedNameDictionary(svcCatParam.DisplayNames);
			
			m_baseParamName = svcCatParam.BaseParamName;
			m_attributes = svcCatParam.Attributes;			
		}

		/// <summary>
		/// Converts this to a service object.
		/// </summary>
		public static Connectivity.Content.Objects.CategoryParameter ToServiceObject(CategoryParameter catParam)
		{
			// Null maps to null rather than throwing.
			if (catParam == null)
				return null;

			Connectivity.Content.Objects.CategoryParameter svcCatParam = new Connectivity.Content.Objects.CategoryParameter();
			svcCatParam.Type = catParam.Type;
			svcCatParam.SubParameters = CategoryParameterList.ToServiceObject(catParam.SubParameters);
			svcCatParam.NoIndex = catParam.NoIndex;
			svcCatParam.IsOptional = catParam.IsOptional;
			svcCatParam.IsModifier = catParam.IsModifier;
			svcCatParam.IsLocalizable = catParam.IsLocalizable;
			svcCatParam.IsDefinitionOnly = catParam.IsDefinitionOnly;
			svcCatParam.InternalName = catParam.InternalName;
			svcCatParam.DisplayName = catParam.DisplayName;
			svcCatParam.DisplayNames = LocalizedNameDictionary.ToServiceObject(catParam.DisplayNames);
			svcCatParam.BaseParamName = catParam.BaseParamName;
			svcCatParam.Attributes = catParam.Attributes;

			// This runs after SubParameters is assigned, so each converted direct child gets
			// ParentCatParam pointing at this new engine object.
			if (svcCatParam.SubParameters != null)
				foreach (Connectivity.Content.Objects.CategoryParameter subCatParam in svcCatParam.SubParameters)
					subCatParam.ParentCatParam = svcCatParam;
			
			return svcCatParam;
		}
		
		//*****************************property*********************************
		/// <summary>
		/// Gets or sets the id of the category parameter
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public long Id
		{
			get	{ return m_id; }
			set	{ m_id = value; }
		}

		[System.Xml.Serialization.XmlAttribute("InternalName")]
		public Guid InternalName
		{
			get	{ return m_internalName; }
			set	{ m_internalName = value; }
		}

		[System.Xml.Serialization.XmlAttribute("DisplayNameId")]
		public string DisplayNameIdStr
		{
			// Guid.Empty is written as null, so the DisplayNameId attribute is left out. An absent
			// attribute never calls the setter, so the field stays Guid.Empty. A malformed string
			// makes new Guid throw FormatException.
			get { if (m_displayNameId == Guid.Empty) return null; 
				  else return m_displayNameId.ToString(); }
			set { if (value == null) m_displayNameId = Guid.Empty;
				  else m_displayNameId = new Guid(value); }
		}

		/// <summary>
		/// Gets and sets the DisplayNameId
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public Guid DisplayNameId
		{
			get { return m_displayNameId; }
			set { m_displayNameId = value; }
		}

		/// <summary>
		/// Gets or sets the localized display names.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public LocalizedNameDictionary DisplayNames
		{
			get { return m_displayNames; }
			set { m_displayNames = value; }
		}

		[System.Xml.Serialization.XmlArray("DisplayName")]
		public LocalizedName[] LocalizedDisplayNames
		{
			get { return m_displayNames == null ? null : m_displayNames.ToArray(); } 
			// The setter adds into the existing dictionary instead of replacing it. Names already
			// present are kept alongside the assigned array.
			set { if (m_displayNames == null)
					m_displayNames = new LocalizedNameDictionary();
				
				m_displayNames.Add(value);
			}
		}
		
		/// <summary>
		/// Gets or sets the display name, i.e. canonical ID, for the Cat Param
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("DisplayName")]
		public string DisplayName
		{
			get { return m_displayName; }
			set { m_displayName = value; }
		}

		/// <summary>
		/// Gets or sets the Type of CatParam.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("UnitType")]
		public string Type
		{
			get { return m_type; }
			set { m_type = value; }
		}

		/// <summary>
		/// Gets or sets a flag determining whether Is(DefinitionOnly)
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("isDefOnly")]
		public bool IsDefinitionOnly
		{
			get	{ return m_isDefOnly; }
			set	{ m_isDefOnly = value; }
		}

		/// <summary>
		/// Gets or sets a flag determining whether Is(Localizable)
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("isLocalizable")]
		public bool IsLocalizable
		{
			get	{ return m_isLocalizable; }
			set	{ m_isLocalizable = value; }
		}

		/// <summary>
		/// Gets or sets a flag determining whether Is(Modifier)
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("isModifier")]
		public bool IsModifier
		{
			get	{ return m_isModifier; }
			set	{ m_isModifier = value; }
		}

		/// <summary>
		/// Gets or sets a flag determining whether Is(Optional)
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("isOptional")]
		public bool IsOptional
		{
			get	{ return	m_isOptional; }
			set	{ m_isOptional = value; }
		}

		/// <summary>
		/// Gets or sets a flag determining whether the parameter should be full text indexed
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("NoIndex")]
		public bool NoIndex
		{
			get	{ return m_noIndex; }
			set	{ m_noIndex = value; }
		}

		/// <summary>
		/// Gets or sets the BaseParamName.  This is the InternalName of the inherited parameter
		/// </summary>
		[System.Xml.Serialization.XmlAttribute()]
		public Guid BaseParamName
		{
			get	{ return m_baseParamName; }
			set	{ m_baseParamName = value; }
		}

		/// <summary>
		/// Gets or sets the list of attributes for this CategoryParameter
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public StringDictionary Attributes
		{
			get { return m_attributes; }
			set	{ m_attributes = value; }
		}

		/// <summary>
		/// An array of name/value pairs, where each pair is a Name and Value for one attribute.
		/// A deprecated catagory attribute used by UI.
		/// Please consider to use Attributes instead
		/// </summary>
		[System.Xml.Serialization.XmlArray("Attributes")]
		public Category.CategoryAttribute[] CatParamAttributes
		{
			get 
			{
				// StringDictionary stores keys in lower case, so an attribute added as "Unit"
				// comes back here as "unit". This getter requires m_attributes to be non-null.
				Category.CategoryAttribute[] attrs = new Category.CategoryAttribute[m_attributes.Keys.Count];
				int i = 0;

				foreach (DictionaryEntry attr in m_attributes)
					attrs[i++] = new Category.CategoryAttribute((string)attr.Key, (string)attr.Value);
				
				return attrs;
			}
			set 
			{
				SetAttributes(value);
			}
		}

		/// <summary>
		/// Gets or sets the list of sub class of CatParam, if any
		/// </summary>
		[System.Xml.Serialization.XmlElement("CategoryParameter")]
		public CategoryParameter[] SubParametersArray
		{
			get { return m_subCatParams == null ? null : m_subCatParams.ToArray(); }
			// Null clears the list. A non-null array is appended to any existing list rather than
			// replacing it.
			set 
			{
				if (value == null)
					m_subCatParams = null;
				else	// initialize array list 
				{
					if (m_subCatParams == null)
						m_subCatParams = new CategoryParameterList();

					m_subCatParams.Add(value);
				}
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public CategoryParameterList SubParameters
		{
			get	{ return m_subCatParams; }
			set	{ m_subCatParams = value; }
		}
		
		//****************************private functions*******************************
		private void SetAttributes(Category.CategoryAttribute[] attrs)
		{
			// A null array is ignored. StringDictionary keys are case-insensitive, so a repeated
			// name, such as "Unit" followed by "unit", makes Add throw ArgumentException.
			if (attrs != null)
				foreach (Category.CategoryAttribute attr in attrs)
					this.Attributes.Add(attr.Name, attr.Value);
		}

		//******************************fields*************************************
		private Guid m_internalName;						// the internal name of the catParam
		private System.Guid m_displayNameId;				// the display name id of the catparam
		private LocalizedNameDictionary m_displayNames; // Localized names
		private string m_type;								// the type of the catParam 
		private long m_id;									// the id of the instance of the catparam
		private string m_displayName;						// display name of the CatParam
		private Guid m_baseParamName;						// inherited name
        private StringDictionary m_attributes = new StringDictionary();
		private bool m_isLocalizable = false;				// the flag of whether the catparam is localizable
		private bool m_isModifier = false;					// the flag of whether the catparam is modifier
		private bool m_isOptional = false;					// the flag of whether the catparam is optional
		private bool m_isDefOnly = false;					// the flag of whether the catparam is def only
		private bool	m_noIndex = false;						// flag for indexing level
		private CategoryParameterList m_subCatParams;		// the list of catParams belong to this one
	}
}
