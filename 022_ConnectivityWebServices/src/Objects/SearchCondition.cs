/*
 * Receives search conditions from clients in XML form and converts them into core SearchCondition
 * objects. Fields are written by deserialization and read back only through the get-only
 * accessors. FromArray maps this class's own PropertySearchType onto the core enum by name before
 * building each core object.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

using Connectivity.Core.Util;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for SearchCondition.
	/// </summary>
	[XmlType("SrchCond")]
	public class SearchCondition
	{
		[XmlAttribute(AttributeName="PropDefId")]
		public long m_propertyDefID;

		[XmlAttribute(AttributeName="PropSetId")]
		public String m_propertySetID = "";

		[XmlAttribute(AttributeName="PropId")]
		public String m_propertyID = "";

		[XmlAttribute(AttributeName="ValTyp")]
		public String m_valueType = "";

		[XmlAttribute(AttributeName="SrchOper")]
		public long m_operator;

		[XmlAttribute(AttributeName="SrchTxt")]
		public String m_searchText = "";

		/// <summary>
		/// An absent attribute leaves the default value 0, which is SingleProperty.
		/// </summary>
		[XmlAttribute(AttributeName="PropTyp")]
		public PropertySearchType m_propSearchype;
		
		public SearchCondition()
		{
		}

		#region Accessors
		/// <summary>
		/// The accessors are get-only, so values arrive only through XML deserialization or direct
		/// field writes.
		/// </summary>
		public long  PropertyDefinitionId
		{
			get			
			{
				return m_propertyDefID;
			}
		}
			
		public String  PropertySetId
		{
			get			
			{
				return m_propertySetID;
			}
		}
			
		public String   PropertyId
		{
			get			
			{
				return m_propertyID;
			}
		}
			
		public String    ValueType
		{
			get			
			{
				return m_valueType;
			}
		}

        public long SearchOperator
		{
			get			
			{
				return m_operator;
			}
		}
			
		public String    SearchText 
		{
			get			
			{
				return m_searchText;
			}
		}

		public PropertySearchType PropSearchType
		{
			get			
			{
				return m_propSearchype;
			}
		}

		#endregion

        /// <summary>
        /// Mirrors the core search type enum. FromArray matches the two by member name, not by
        /// numeric value, so adding a member here needs a matching case there.
        /// </summary>
        public enum PropertySearchType
        {
            /** Search for a specific property and its related value. */
            SingleProperty = 0,

            /** Search all properties in the knowledge base that have a matching value*/
            AllProperties = 1,

            /** Search all properties in the knowledge base that have a matching value and all text inside any of the document types (pdfs, word documents, excel sheets, etc) */
            AllPropertiesAndContent = 2,
        }

		/// <summary>
		/// Builds one core condition per element, keeping the array length and order. The core
		/// objects are rebuilt from the accessor values, so later edits to the web objects do not
		/// reach them.
		/// </summary>
		public static Connectivity.Core.Util.SearchCondition[] FromArray( SearchCondition[] webObjs )
		{
			// A null input array gives an empty array, not null.
			int length = (webObjs != null) ? webObjs.Length : 0;
			
			Connectivity.Core.Util.SearchCondition[] srvSrcAttrObjs = new Connectivity.Core.Util.SearchCondition[length];
			for ( int i = 0; i < length; i++)
			{
				SearchCondition webObj = webObjs[i];
				// Null elements are kept as null entries instead of being skipped, so indexes stay
				// aligned with the input.
				if ( webObj == null )
				{
					srvSrcAttrObjs[i] = null;
				}
				else
				{
					
                    // Any value outside the three cases, such as one cast from 5, falls through
                    // the switch and keeps this SingleProperty default.
                    Connectivity.Core.Util.SearchCondition.PropertySearchType propType = Connectivity.Core.Util.SearchCondition.PropertySearchType.SingleProperty;
                    
                    switch (webObj.PropSearchType)
					{
                        case SearchCondition.PropertySearchType.SingleProperty: 
                            propType = Connectivity.Core.Util.SearchCondition.PropertySearchType.SingleProperty; 
                            break;
                        case SearchCondition.PropertySearchType.AllProperties: 
                            propType = Connectivity.Core.Util.SearchCondition.PropertySearchType.AllProperties; 
                            break;
                        case SearchCondition.PropertySearchType.AllPropertiesAndContent: 
                            propType = Connectivity.Core.Util.SearchCondition.PropertySearchType.AllPropertiesAndContent; 
                            break;
                    }
                    
                    srvSrcAttrObjs[i] = new Connectivity.Core.Util.SearchCondition(
						webObj.PropertyDefinitionId, webObj.PropertySetId, webObj.PropertyId, 
						webObj.ValueType, 
                        webObj.SearchOperator, webObj.SearchText, propType);
					
				}
			}
			return srvSrcAttrObjs;
		}
	}
}
