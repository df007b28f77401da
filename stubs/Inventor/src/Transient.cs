// Stands in for the 3D CAD host's transient objects: name/value maps, translation contexts, data media.
using System;
using System.Collections.Generic;

namespace Inventor
{
    public enum IOMechanismEnum
    {
        kUnspecifiedIOMechanism = 13057,
        kFileBrowseIOMechanism = 13059,
    }

    public partial class TransientObjects
    {
        public NameValueMap CreateNameValueMap()
        {
            return new NameValueMap();
        }

        public TranslationContext CreateTranslationContext()
        {
            return new TranslationContext();
        }

        public DataMedium CreateDataMedium()
        {
            return new DataMedium();
        }
    }

    /// <summary>Ordered name/value pairs; names are unique.</summary>
    public partial class NameValueMap
    {
        private readonly List<KeyValuePair<string, object>> m_items = new List<KeyValuePair<string, object>>();

        public int Count
        {
            get { return m_items.Count; }
        }

        /// <summary>Adds a pair; throws when the name is already there.</summary>
        public void Add(string Name, object Value)
        {
            if (IndexOf(Name) >= 0)
                throw new ArgumentException("Name already in the map: " + Name);
            m_items.Add(new KeyValuePair<string, object>(Name, Value));
        }

        /// <summary>Replaces the value of a name, or adds the pair.</summary>
        public void set_Value(string Index, object Value)
        {
            int i = IndexOf(Index);
            if (i >= 0)
                m_items[i] = new KeyValuePair<string, object>(Index, Value);
            else
                m_items.Add(new KeyValuePair<string, object>(Index, Value));
        }

        /// <summary>
        /// This takes only a name; Inventor's NameValueMap.Value also accepts a 1-based integer
        /// index.
        /// </summary>
        public object get_Value(string Index)
        {
            int i = IndexOf(Index);
            if (i < 0)
                throw new ArgumentException("Name not in the map: " + Index);
            return m_items[i].Value;
        }

        /// <summary>1-based.</summary>
        public string get_Name(int Index)
        {
            return m_items[Index - 1].Key;
        }

        private int IndexOf(string name)
        {
            return m_items.FindIndex(p => p.Key == name);
        }
    }

    public partial class TranslationContext
    {
        public IOMechanismEnum Type { get; set; } = IOMechanismEnum.kUnspecifiedIOMechanism;
    }

    public partial class DataMedium
    {
        public string FileName { get; set; }
    }
}
