using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// A property the explorer shows in its grids. Key names it ("Name!id!set!type", with the
	/// suffixes !dateonly and !timeonly for parts of a date); Id is the server's definition id.
	/// </summary>
	public class PropertyDefinition
	{
		public enum PropertyDefinitionSource
		{
			System,
			Server,
			Document,
			UserProperty,
			// Computed by the client from what it read (011 gives such definitions the Server branch of its value lookup).
			ComputedPropertyFromRead = Server,
			VDF,
			Add
		}

		public PropertyDefinition(long id, string key, string displayName, string dataType)
		{
			Id = id;
			Key = key;
			DisplayName = displayName;
			DataType = dataType;
			Source = PropertyDefinitionSource.System;
		}

		public long Id { get; private set; }
		public string Key { get; private set; }
		public string DisplayName { get; set; }
		public string DataType { get; private set; }
		public PropertyDefinitionSource Source { get; set; }
		public PropertyDefinition BaseProperty { get; set; }
		public string FormatString { get; set; }
		public object[] ValueList { get; set; }

		/// <summary>The property's own name: the first part of its key.</summary>
		public string Name
		{
			get
			{
				int end = Key == null ? -1 : Key.IndexOf('!');
				return end < 0 ? DisplayName : Key.Substring(0, end);
			}
		}

		/// <summary>The text a cell shows for value, through FormatString when one is set.</summary>
		public string Format(object value)
		{
			if (value == null)
				return string.Empty;
			IFormattable formattable = value as IFormattable;
			if (formattable != null && !string.IsNullOrEmpty(FormatString))
				return formattable.ToString(FormatString, null);
			return value.ToString();
		}

		public override string ToString()
		{
			return DisplayName;
		}
	}

	/// <summary>Property definitions by key and by id (a missing one gives null).</summary>
	public class PropertyDefinitions
	{
		private readonly Hashtable m_byKey = new Hashtable();
		private readonly Hashtable m_byId = new Hashtable();
		private readonly ArrayList m_order = new ArrayList();

		public PropertyDefinitions()
		{
		}

		public void Add(PropertyDefinition def)
		{
			if (m_byKey.Contains(def.Key))
				m_order.Remove(m_byKey[def.Key]);
			m_byKey[def.Key] = def;
			if (!m_byId.Contains(def.Id))
				m_byId[def.Id] = def;
			m_order.Add(def);
		}

		public PropertyDefinition this[string key]
		{
			get { return key == null ? null : m_byKey[key] as PropertyDefinition; }
		}

		public PropertyDefinition this[long id]
		{
			get { return m_byId[id] as PropertyDefinition; }
		}

		/// <summary>One definition per id (the first added), in the order added: callers key them by id.</summary>
		public ICollection Values
		{
			get
			{
				ArrayList values = new ArrayList();
				foreach (PropertyDefinition def in m_order)
					if (m_byId[def.Id] == def)
						values.Add(def);
				return ArrayList.ReadOnly(values);
			}
		}

		public int Count
		{
			get { return m_order.Count; }
		}
	}

	/// <summary>The value of one property of one object.</summary>
	public class PropertyItem
	{
		public PropertyItem(long objectId, PropertyDefinition def, object value)
		{
			ObjectId = objectId;
			Definition = def;
			Value = value;
		}

		public long ObjectId { get; private set; }
		public PropertyDefinition Definition { get; private set; }
		public object Value { get; set; }

		public long PropertyDefinitionID
		{
			get { return Definition == null ? 0 : Definition.Id; }
		}
	}

	public class PropertyConstraint
	{
	}

	public interface IPropertyEditor
	{
	}

	/// <summary>Which properties of which objects to read.</summary>
	public class PropertyRetrievalArguments
	{
		public PropertyRetrievalArguments(IEnumerable retrievalObjects, IEnumerable definitions)
		{
			RetrievalObjects = retrievalObjects;
			Definitions = definitions;
		}

		public IEnumerable RetrievalObjects { get; private set; }
		public IEnumerable Definitions { get; private set; }
	}

	/// <summary>Values read: for each object, its values by property key.</summary>
	public class PropertyRetrievalValues
	{
		private readonly Hashtable m_values;

		private PropertyRetrievalValues(Hashtable values)
		{
			m_values = values;
		}

		public static PropertyRetrievalValues FromHashtable(Hashtable values)
		{
			return new PropertyRetrievalValues(values);
		}

		public object GetValue(object obj, string key)
		{
			Hashtable values = m_values[obj] as Hashtable;
			return values == null ? null : values[key];
		}
	}

	/// <summary>A part of the values read, reported while reading.</summary>
	public class PropertyRetrievalIncrementalResults
	{
		public PropertyRetrievalIncrementalResults()
		{
		}

		public IEnumerable Definitions { get; set; }
		public PropertyRetrievalValues Values { get; set; }
	}

	/// <summary>
	/// The properties of one kind of object: their definitions (from its definition provider)
	/// and their values (from its value provider).
	/// </summary>
	public class PropertyProvider
	{
		public interface IPropertyDefinitionProvider
		{
			PropertyDefinitions LoadDefinitions();
			PropertyDefinitions LoadDefinitions(PropertyDefinition.PropertyDefinitionSource source);
			IList<PropertyDefinition> AddUserDefinedDefinitions(IList<PropertyDefinition> defs);
			void UpdateUserDefinedDefinition(PropertyDefinition def);
			void DeleteUserDefinedDefinitions(IEnumerable<PropertyDefinition> defs);
			IEnumerable<PropertyConstraint> LoadConstraints();
			PropertyConstraint AddConstraint(PropertyDefinition def, PropertyConstraint constraint);
			void UpdateConstraint(PropertyDefinition def, PropertyConstraint constraint);
			void DeleteConstraint(PropertyDefinition def, PropertyConstraint constraint);
		}

		public interface IPropertyValueProvider
		{
			string GetCellTextOverride(IExplorerObject explorerObject, PropertyDefinition propDef, string currentText, object currentValue);
			string GetDataTip(IExplorerObject explorerObject, PropertyDefinition propDef, object currentCellValue, string strCurrentValue);
			void GetPropertyValues(BackgroundWorker worker, PropertyRetrievalArguments args);
			PropertyRetrievalValues GetPropertyValues(PropertyRetrievalArguments args);
			void GetExplorerObjectProperties(IEnumerable explorerObjects, IEnumerable properties, Hashtable results);
			Image GetPropertyHeaderImage(PropertyDefinition propDef);
			Type GetPersistentGridStateType(string context);
			IPropertyEditor PropertyEditor { get; set; }
		}

		private readonly Type m_objectType;
		private PropertyDefinitions m_definitions;

		public PropertyProvider(Type objectType)
		{
			m_objectType = objectType;
		}

		public Type ObjectType
		{
			get { return m_objectType; }
		}

		public string Name { get; set; }
		public ISearchProvider SearchProvider { get; set; }
		public IPropertyDefinitionProvider DefinitionProvider { get; set; }
		public IPropertyValueProvider ValueProvider { get; set; }

		/// <summary>The definitions, loaded from the definition provider on first use.</summary>
		public PropertyDefinitions Definitions
		{
			get
			{
				if (m_definitions == null)
					m_definitions = DefinitionProvider == null ? new PropertyDefinitions() : DefinitionProvider.LoadDefinitions();
				if (m_definitions == null)
					m_definitions = new PropertyDefinitions();
				return m_definitions;
			}
		}

		/// <summary>Forgets the definitions; the next use loads them again.</summary>
		public void ResetDefinitions()
		{
			m_definitions = null;
		}

		public override string ToString()
		{
			return Name;
		}
	}

	/// <summary>The properties of several kinds of objects shown together.</summary>
	public class MultiPropertyProvider : PropertyProvider
	{
		private readonly ArrayList m_providers = new ArrayList();

		public MultiPropertyProvider() : base(typeof(IExplorerObject))
		{
		}

		public ArrayList Providers
		{
			get { return m_providers; }
		}
	}

	/// <summary>The property providers, by the type of their objects.</summary>
	public class PropertyManager
	{
		private readonly Hashtable m_providers = new Hashtable();

		public void AddProvider(PropertyProvider provider)
		{
			m_providers[provider.ObjectType] = provider;
		}

		public PropertyProvider GetProviderCache(Type type)
		{
			return type == null ? null : m_providers[type] as PropertyProvider;
		}

		public ICollection Providers
		{
			get { return m_providers.Values; }
		}
	}

	/// <summary>Definitions met so far in any provider, by key.</summary>
	public static class CachedPropertyList
	{
		public static PropertyDefinition GetPropertyDefinition(string key)
		{
			foreach (PropertyProvider provider in ExplorerApp.PropertyManager.Providers)
			{
				PropertyDefinition def = provider.Definitions[key];
				if (def != null)
					return def;
			}
			return null;
		}
	}

	public static class PropertyUtils
	{
		/// <summary>The name of a data type shown to the user.</summary>
		public static string GetPropertyDefinitionTypeName(string dataType)
		{
			switch ((dataType ?? string.Empty).ToLowerInvariant())
			{
				case "nvarchar":
				case "string":
				case "text":
					return "Text";
				case "datetime":
					return "Date";
				case "bit":
				case "bool":
					return "Boolean";
				case "int":
				case "bigint":
				case "float":
				case "real":
				case "numeric":
					return "Number";
				case "image":
					return "Image";
				default:
					return dataType;
			}
		}
	}
}
