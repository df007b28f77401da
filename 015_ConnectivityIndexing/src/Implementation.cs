using System;
using System.Collections;

namespace Connectivity.Indexing
{
	#region Property

	/// <summary>
	/// Holds one typed property value together with the variant tag that says how to read it. Each
	/// setter stores the value and sets the tag, so the tag always matches the last setter used.
	/// </summary>
	public class PropertyData : IPropertyData
	{
		private PropVariantTypes m_eType;
		private object m_Value;

		public PropertyData(){}
		
		public override string ToString()
		{
			// Throws if no setter has been called yet, because the value starts as null.
			return m_Value.ToString();
		}

		#region IPropertyData Members

		/// <summary>
		/// Reads as PropVariantEMPTY (zero) until a setter runs, since the field is never
		/// initialized.
		/// </summary>
		public PropVariantTypes Type 
		{
			get 
			{
				return m_eType;
			}
		}

		public object GetValueAsObject 
		{
			get 
			{
				return m_Value;
			}
		}

		/// <summary>
		/// Each getter casts the stored object straight to its own type. Reading through a getter
		/// that does not match the last setter throws InvalidCastException: after ValueI4 = 5,
		/// reading ValueI8 fails even though 5 fits in a long.
		/// </summary>
		public sbyte ValueI1 
		{
			get
			{
				return (sbyte)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantI1;
			}
		}

		public byte ValueUI1
		{
			get 
			{
				return (byte)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantUI1;
			}
		}

		public short ValueI2 
		{
			get 
			{
				return (short)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantI2;
			}
		}

		public ushort ValueUI2 
		{
			get 
			{
				return (ushort)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantUI2;
			}
		}

		public int ValueI4 
		{
			get 
			{
				return (int)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantI4;
			}
		}

		/// <summary>
		/// Holds the same CLR type as ValueI4, so the stored value can be read through either
		/// getter. Only Type tells the two apart.
		/// </summary>
		public int ValueINT 
		{
			get 
			{
				return (int)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantINT;
			}
		}

		public uint ValueUI4 
		{
			get 
			{
				return (uint)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantUI4;
			}
		}

		public long ValueI8 
		{
			get 
			{
				return (long)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantI8;
			}
		}

		public ulong ValueUI8 
		{
			get 
			{
				return (ulong)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantUI8;
			}
		}

		public float ValueR4 
		{
			get 
			{
				return (float)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantR4;
			}
		}

		public double ValueR8 
		{
			get 
			{
				return (double)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantR8;
			}
		}

		/// <summary>
		/// BSTR, LPSTR, LPWSTR and CLSID all store a plain string, so any of their getters can read
		/// the value. Type records which of the four was set last.
		/// </summary>
		public string ValueBSTR 
		{
			get 
			{
				return (string)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantBSTR;
			}
		}

		public bool ValueBOOL 
		{
			get 
			{
				return (bool)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantBOOL;
			}
		}

		public System.DateTime ValueFILETIME 
		{
			get 
			{
				return (System.DateTime)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantFILETIME;
			}
		}

		public string ValueLPSTR 
		{
			get 
			{
				return (string)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantLPSTR;
			}
		}

		public string ValueLPWSTR 
		{
			get 
			{
				return (string)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantLPWSTR;
			}
		}

		public string ValueCLSID 
		{
			get 
			{
				return (string)m_Value;
			}
			set 
			{
				m_Value = value;
				m_eType = PropVariantTypes.PropVariantCLSID;
			}
		}

		public byte[] ValueCF 
		{
			get 
			{
				return (byte[])m_Value;
			}
			set 
			{
				// Copies the bytes through an ArrayList, so later changes to the caller's array do
				// not reach the stored value. A null array throws ArgumentNullException here, and
				// both the value and the type stay unchanged.
				ArrayList alBytes = new ArrayList(value);
				m_Value = alBytes.ToArray(typeof(byte));
				m_eType = PropVariantTypes.PropVariantCF;
			}
		}

		public byte[] ValueBLOB 
		{
			get 
			{
				return (byte[])m_Value;
			}
			set 
			{
				ArrayList alBytes = new ArrayList(value);
				m_Value = alBytes.ToArray(typeof(byte));
				m_eType = PropVariantTypes.PropVariantBLOB;
			}
		}

		public byte[] ValueBLOBOBJECT 
		{
			get 
			{
				return (byte[])m_Value;
			}
			set 
			{
				ArrayList alBytes = new ArrayList(value);
				m_Value = alBytes.ToArray(typeof(byte));
				m_eType = PropVariantTypes.PropVariantBLOB_OBJECT;
			}
		}

		#endregion
	}

	/// <summary>
	/// FileProperties Class
	/// The class is used to hold a list of property objects
	/// </summary>
	public class FileProperties : CollectionBase, IFileProperties
	{

		/// <summary>
		/// FileProperties class constructor
		/// </summary>
		public FileProperties()
		{

		}

		/// <summary>
		/// Creates an empty property, appends it, and hands it back so the caller can fill it in.
		/// The null checks never fire, because new never yields null and ArrayList-backed Add
		/// returns the new index, not -1.
		/// </summary>
		public FileProperty Add()
		{
			FileProperty prop = new FileProperty();
			if (prop == null)
				return null;

			if (-1 == Add(prop))
				return null;
			return prop;
		}

		/// <summary>
		/// Method used to add a property object
		/// </summary>
		/// <param name="item">A FileProperty object to add to a list</param>
		/// <returns>An index of a new property in a list</returns>
		public int Add(FileProperty item)
		{
			int index = List.Add(item);
			return index;
		}

		/// <summary>
		/// Method used to add a range of properties in a list
		/// </summary>
		/// <param name="items">An array of properties to add to a list</param>
		public void AddRange(FileProperty[] items)
		{
			// Holds the list's lock for the whole loop, so other code that locks SyncRoot sees
			// either none or all of the items. A null array throws before anything is added.
			lock(List.SyncRoot)
			{
				for (int i = 0; i < items.Length; i++)
				{
					Add(items[i]);
				}
			}
		}

		/// <summary>
		/// Method used to remove a property from a list
		/// </summary>
		/// <param name="item">A property to remove from the list</param>
		/// <returns>True/False. Method always returns True</returns>
		public bool Remove(FileProperty item)
		{
			// Removing an item that is not in the list does nothing, so the result is true whether
			// or not anything was removed.
			List.Remove(item);
			return true;
		}

		/// <summary>
		/// Method used to clear a list
		/// </summary>
		public void Clear()
		{
			// Reads the count once and removes items from the end, so the indexes still to be
			// visited stay valid while the list shrinks. Because Remove goes through List, the
			// CollectionBase OnRemove hooks run for each item.
			int count = List.Count;
			for (int i = 0; i < count; i++)
			{
				FileProperty prop = (FileProperty)List[(count - 1) - i];
				Remove(prop);
			}
			List.Clear();
		}

		/// <summary>
		/// Method used to search an index with the list
		/// </summary>
		/// <param name="item">A property to find in a list</param>
		/// <returns>The index of first verbose property found in the list</returns>
		public int IndexOf(FileProperty item)
		{
			return List.IndexOf(item);
		}

		/// <summary>
		/// Explicit implementations let COM and interface callers use the collection while the
		/// public methods keep their concrete FileProperty types.
		/// </summary>
		IFileProperty IFileProperties.Add()
		{
			FileProperty prop = Add();
			return prop;
		}

		bool IFileProperties.Remove(IFileProperty fileProperty)
		{
			// Throws InvalidCastException if the property passed in is some other IFileProperty
			// implementation.
			return Remove((FileProperty)fileProperty);
		}
	}

	/// <summary>
	/// FileProperty class implementation
	/// The class is used to hold information about a single property
	/// </summary>
	public class FileProperty : IFileProperty
	{
		/// <summary>
		/// Data starts as the same PropertyData instance that m_PropertyData holds. If Data is
		/// replaced, m_PropertyData still keeps the original instance.
		/// </summary>
		IPropertyData m_Data;
		private string m_PropertySetID = ""; // GUID of a property set for this property
		private string m_PropertyID = ""; // ID of a property in a PSS
		private long m_DataLength;	// length of this property's data (used for strings & binary data)
		private string m_FriendlyName = ""; // friendly name for the property description purpose
		private string m_ColumnName = ""; // name of the column in a Property DataStore
		private string m_DataType = ""; // type of the data
		private bool m_IncludeInDoc; // prop value is retrieved from doc and indexed with IFilter
		private bool m_SearchSort; // prop value is searchable and sortable with a DataStore
		private bool m_IndexField; // Set this property as indexed 
		private PropertyData m_PropertyData;

		/// <summary>
		/// A GUID form of the property set ID property set for this property
		/// </summary>
		public string PropertySetID
		{
			get{return m_PropertySetID;}
			set{m_PropertySetID = value;}
		}

		/// <summary>
		/// A GUID form of the property ID
		/// </summary>
		public string PropertyID
		{
			get{return m_PropertyID;}
			set{m_PropertyID = value;}
		}

		/// <summary>
		/// A property value
		/// </summary>
		public IPropertyData Data
		{
			get{return m_Data;}
			set{m_Data = value;}
		}

		/// <summary>
		/// Friendly name of this property
		/// </summary>
		public string FriendlyName
		{
			get{return m_FriendlyName;}
			set{m_FriendlyName = value;}
		}

		/// <summary>
		/// Column name under which this property will appear in the index engine
		/// </summary>
		public string ColumnName
		{
			get{return m_ColumnName;}
			set{m_ColumnName = value;}
		}

		/// <summary>
		/// A data type of this property
		/// </summary>
		public string DataType
		{
			get{return m_DataType;}
			set{m_DataType = value;}
		}

		/// <summary>
		/// Length of property value in an index
		/// </summary>
		public long DataLength
		{
			get{return m_DataLength;}
			set{m_DataLength = value;}
		}

		/// <summary>
		/// Set this property to be retrieved from doc and indexed using IFilter
		/// </summary>
		public bool IncludeInDoc
		{
			get{return m_IncludeInDoc;}
			set{m_IncludeInDoc = value;}
		}

		/// <summary>
		/// Set this property to be searchable and sortable using DataStore
		/// </summary>
		public bool SearchSort
		{
			get{return m_SearchSort;}
			set{m_SearchSort = value;}
		}

		/// <summary>
		/// Set this property to be an indexed column
		/// </summary>
		public bool IndexField
		{
			get{return m_IndexField;}
			set{m_IndexField = value;}
		}

		/// <summary>
		/// FileProperty class constructor
		/// </summary>
		public FileProperty()
		{
			m_PropertyData = new PropertyData();
			m_Data = m_PropertyData;
		}
		
	}
	#endregion

	// property data types copied from MSDN
	public enum PropVariantTypes
	{
		PropVariantEMPTY            =   0,
		PropVariantNULL             =   1,
		PropVariantI2               =   2,
		PropVariantI4               =   3,
		PropVariantR4               =   4,
		PropVariantR8               =   5,
		PropVariantCY               =   6,
		PropVariantDATE             =   7,
		PropVariantBSTR             =   8,
		PropVariantDISPATCH         =   9,
		PropVariantERROR            =   10,
		PropVariantBOOL             =   11,
		PropVariantVARIANT          =   12,
		PropVariantUNKNOWN          =   13,
		PropVariantDECIMAL          =   14,

		PropVariantI1               =   16,
		PropVariantUI1              =   17,
		PropVariantUI2              =   18,
		PropVariantUI4              =   19,
		PropVariantI8               =   20,
		PropVariantUI8              =   21,
		PropVariantINT              =   22,
		PropVariantUINT             =   23,
		PropVariantVOID             =   24,
		PropVariantHRESULT          =   25,
		PropVariantPTR              =   26,
		PropVariantSAFEARRAY        =   27,
		PropVariantCARRAY           =   28,
		PropVariantUSERDEFINED      =   29,
		PropVariantLPSTR            =   30,
		PropVariantLPWSTR           =   31,
		PropVariantRECORD           =   36,
		PropVariantINT_PTR          =   37,
		PropVariantUINT_PTR         =   38,

		PropVariantFILETIME         =   64,
		PropVariantBLOB             =   65,
		PropVariantSTREAM           =   66,
		PropVariantSTORAGE          =   67,
		PropVariantSTREAMED_OBJECT  =   68,
		PropVariantSTORED_OBJECT    =   69,
		PropVariantBLOB_OBJECT      =   70,
		PropVariantCF               =   71,
		PropVariantCLSID            =   72,
		PropVariantVERSIONED_STREAM =   73,

		/// <summary>
		/// Per the PROPVARIANT convention, VECTOR, ARRAY and BYREF are flag bits that can be
		/// combined with a base type. TYPEMASK extracts the base type: (VECTOR | I4) &amp; TYPEMASK
		/// gives I4.
		/// </summary>
		PropVariantBSTR_BLOB         =   0xfff,
		PropVariantVECTOR            =   0x1000,
		PropVariantARRAY             =   0x2000,
		PropVariantBYREF             =   0x4000,
		PropVariantRESERVED          =   0x8000,
		PropVariantILLEGAL           =   0xffff,
		PropVariantILLEGALMASKED     =   0xfff,
		PropVariantTYPEMASK          =   0xfff
	}
}
