/*
 * Reads and writes property definitions and their attribute rows (default values and value list
 * members) through stored procedures. Each read method ends in BuildPropertyDef, which turns one
 * definition row and a shared attribute table into a PropertyDefinition. GetPropertyDefinition,
 * FindPropertyDef, GetPropertyDefinitions and SetPropertyDefDisplayName each pass it a two-table
 * result set. Custom definitions are written by AddorUpdateCustomPropertyDef and then get their
 * attributes one row per call through AddPropertyDefAttribute and DeletePropertyDefAttribute.
 * Procedures that report a status put it in parameter 0, which is read after execution and mapped
 * to exceptions.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	public  class PropertyDefinitions
	{       
        private const string ADD_PROPERTY_DEF = "AddPropertyDef";
        private const string ADDORUPDATE_CUSTOM_PROPERTY_DEF =
                                                    "AddorUpdateCustomPropertyDef";
        private const string ADD_PROPERTY_DEF_INTRINSIC = "AddPropertyDefIntrinsic";
        private const string ADD_PROPERTY_DEF_ATTR = "AddPropertyDefAttribute";        
        private const string GET_PROPERTY_DEF = "GetPropertyDef";
        private const string FIND_PROPERTY_DEF = "FindPropertyDef";
        private const string GET_PROPERTY_DEFS = "GetPropertyDefs";
        private const string DELETE_PROPERTY_DEF_ATTR = "DeletePropertyDefAttr"; 
        private const string ACTIVATE_PROPERTY_DEF = "ActivatePropertyDef";
        private const string DELETE_CUSTOM_PROPERTY_DEF = "DeleteCustomPropertyDef";        
        private const string SET_PROPERTYDEF_DISP_NAME = "SetPropertyDefDisplayName";

        /// <summary>
        /// Flags can be combined, and GetPropertyDefinitions turns each bit into a separate boolean
        /// procedure argument. IncludeNonActive is the same bit as IncludeInactive.
        /// </summary>
        [Flags]
        public enum GetOptions
        {
            Default = 0x0,
            IncludeInactive = 0x1,
            IncludeGroups = 0x2,
            CalculateUsage = 0x4,
            IncludeNonActive = IncludeInactive,
        };
        /// <summary>
        /// Adds a property definition that is special and has some relationship to a particular set of Properties. Needed for Addin defined properties and derived properties so far.
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="propertySetId"></param>
        /// <param name="friendlyName"></param>
        /// <param name="systemName"></param>
        /// <param name="dataType"></param>
        /// <param name="entityClassId"></param>
        /// <param name="source"></param>
        /// <returns></returns>
        public static long AddPropertyDef(string propertyId,
                                          Guid propertySetId,
                                          string friendlyName,
                                          string systemName,
                                          string dataType,
                                          EntityClass entityClassId,
                                          PropertyDefSource source)
		{
		    DbDataReader dataReader = null;
			long propertydefid = 0;
			try
			{
                // The type is checked before any database call, so an unsupported type throws
                // ArgumentException with the type string and nothing is written.
                if (!DataUtils.IsSupportedSQLType(dataType))
				{
					throw new ArgumentException(dataType);
				}
                SqlParameter[] prams = SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_DEF);
                int pIndex = 0;
                // A running index assigns values by position, so this sequence must match the
                // procedure's parameter order. The entity class is sent as its long value and the
                // set id as its string form.
                prams[pIndex++].Value = (long)entityClassId;
                prams[pIndex++].Value = source;
                prams[pIndex++].Value = propertyId;
                prams[pIndex++].Value = propertySetId.ToString();
                prams[pIndex++].Value = friendlyName;
                prams[pIndex++].Value = systemName;
                prams[pIndex++].Value = dataType;

                dataReader = 
                    SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                        ADD_PROPERTY_DEF, prams);

				// The new id is the first column of the first returned row. If no row comes back,
				// the method returns 0.
				if (dataReader.Read())
				{
					propertydefid = dataReader.GetInt64(0); 				
				}
			}
			finally
			{
                // Closing in finally releases the reader even when Read or GetInt64 throws.
                if ((dataReader != null) && !dataReader.IsClosed)
					dataReader.Close();                
			}
			
			return propertydefid;
		}

        /// <summary>
        /// Adds a property definition that refers to an intrinsic property.  this is called from DatabaseReorganize which
        /// was built after classes were consolidated and intrisic properties had an assigned property definition id
        /// </summary>
        /// <param name="propertyDefId"></param>
        /// <param name="propertyId"></param>
        /// <param name="propertySetId"></param>
        /// <param name="friendlyName"></param>
        /// <param name="systemName"></param>
        /// <param name="dataType"></param>
        /// <param name="entityClassId"></param>
        /// <returns></returns>
        public static long AddPropertyDefIntrinsic(
            long propertyDefId,
            long propertyId,
            Guid propertySetId,
            string friendlyName,
            string systemName,
            string dataType,
            EntityClass entityClassId)
        {
            DbDataReader dataReader = null;

            try
            {
                // Unlike AddPropertyDef, no data type check is made, and the caller supplies the
                // definition id, which goes first, with the entity class second.
                SqlParameter[] prams = SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_DEF_INTRINSIC);
                int pIndex = 0;
                prams[pIndex++].Value = propertyDefId;
                prams[pIndex++].Value = (long)entityClassId;
                prams[pIndex++].Value = propertyId;
                prams[pIndex++].Value = propertySetId.ToString();
                prams[pIndex++].Value = friendlyName;
                prams[pIndex++].Value = systemName;
                prams[pIndex++].Value = dataType;

                dataReader =
                    SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                        ADD_PROPERTY_DEF_INTRINSIC, prams);

                if (dataReader.Read())
                {
                    // When a row comes back, its first column replaces the supplied id. Otherwise
                    // the supplied id is returned unchanged.
                    propertyDefId = dataReader.GetInt64(0);
                }
            }
            finally
            {
                if ((dataReader != null) && !dataReader.IsClosed)
                    dataReader.Close();
            }

            return propertyDefId;
        }

        /// <summary>
        /// AddorUpdateCustomPropertyDef
        /// </summary>
        /// <param name="entityClassId"></param>
        /// <param name="propName"></param>
        /// <param name="dataType"></param>
        /// <param name="active"></param>
        /// <param name="updateid"></param>
        /// <returns></returns>
        private static long AddorUpdateCustomPropertyDef(
                                        long entityClassId,
                                        string propName,
                                        string dataType,
                                        bool active,
                                        Nullable<long> updateid)
        {
            // Add and update both use this method: updateid is null from AddCustomPropertyDef and
            // the existing id from UpdateCustomPropertyDef. The type check runs first, so an
            // unsupported type never reaches the database.
            if (!DataUtils.IsSupportedSQLType(dataType))
            {
                throw new ArgumentException(dataType);
            }

            SqlParameter[] prams =
                    SqlParameterCache.GetSpParameterSet(ADDORUPDATE_CUSTOM_PROPERTY_DEF, true);
            int pIndex = 0;
            // Slot 0 is set to receive the procedure's return value, so the inputs start at index
            // 1.
            prams[pIndex++].Direction = ParameterDirection.ReturnValue;
            prams[pIndex++].Value = entityClassId;
            prams[pIndex++].Value = propName;
            prams[pIndex++].Value = dataType; ;
            prams[pIndex++].Value = active;
            prams[pIndex++].Value = updateid;

            object result = SqlAccess.ExecuteScalar(CommandType.StoredProcedure,
                                                    ADDORUPDATE_CUSTOM_PROPERTY_DEF,
                                                    prams);
            // The status is only filled in after execution. Unboxing it with (int) expects an int
            // return value.
            int e = (int)prams[0].Value;
            // Code 1 becomes ArgumentNullException, 2 a duplicate name and 3 a clash with an
            // intrinsic property name, and the last two carry propName. Code 0 and any other code
            // fall through to the scalar check.
            switch (e)
            {
                case 1:
                    throw new ArgumentNullException();
                case 2:
                    throw new EncodableException(
                        CorePropertyErrCodes.DuplicatePropertyDefName, new string[] { propName });
                case 3:
                    throw new EncodableException(
                        CorePropertyErrCodes.IntrinsicPropertyNameCollision, new string[] { propName });
                case 0:
                default:
                    // A null scalar means no id came back, and this is reported as a failed add.
                    if (result == null)
                    {
                        throw new EncodableException(CorePropertyErrCodes.AddCustomPropertyDefFailed);
                    }
                    break;
            }
            // The scalar must be a boxed long, because any other numeric type makes this unbox
            // throw.
            return (long)result; 
        }

        public static long AddCustomPropertyDef(CustomPropertyDefinition pd)
        {
            // The definition row is written first because every attribute row that follows needs
            // its new id.
            long newid = AddorUpdateCustomPropertyDef(
                                                    pd.EntityClassId,
                                                    pd.Name,
                                                    pd.DataType,
                                                    pd.Active,
                                                    null);
            // A null default adds no row. A null ValueList adds none either, and each list item
            // becomes one ValueListMember row, so three items mean three procedure calls.
            if (pd.DefaultValue != null)
            {
                AddPropertyDefAttribute(newid,
                            (int)PropertyDefAttributeKind.DefaultValue, pd.DefaultValue);
            }
            if (pd.ValueList != null)
            {
                foreach (object item in pd.ValueList)
                {
                    AddPropertyDefAttribute(newid,
                            (int)PropertyDefAttributeKind.ValueListMember, item);
                }
            }

            return newid;
        }

        public static void DeleteCustomPropertyDef(long propertyDefId)
        {
            // The existing definition is loaded to check it. A missing id or any source other than
            // Custom throws BadPropertyDefId before the delete runs.
            PropertyDefinition propdef = GetPropertyDefinition(propertyDefId);
            if (propdef == null ||
                propdef.Source != PropertyDefSource.Custom)
            {
                throw new EncodableException(CorePropertyErrCodes.BadPropertyDefId);
            }

            SqlParameter[] prams =
                SqlParameterCache.GetSpParameterSet(DELETE_CUSTOM_PROPERTY_DEF);
            int pIndex = 0;
            // Only the id is sent, because the custom check already happened through the separate
            // read above.
            prams[pIndex++].Value = propertyDefId;

            SqlAccess.ExecuteNonQuery(
                CommandType.StoredProcedure,
                DELETE_CUSTOM_PROPERTY_DEF,
                prams);
        }

        public static void UpdateCustomPropertyDef(CustomPropertyDefinition pd)
        {
            // The old definition is read before the row is rewritten because its default value,
            // value list and usage count decide which attribute rows change below.
            PropertyDefinition olddef = GetPropertyDefinition(pd.Id);
            if (olddef == null ||
                olddef.Source != PropertyDefSource.Custom)
            {
                throw new EncodableException(CorePropertyErrCodes.BadPropertyDefId);
            }

            // The returned id is not used, and the attribute calls below are keyed on pd.Id.
            AddorUpdateCustomPropertyDef(
                                        pd.EntityClassId,
                                        pd.Name,
                                        pd.DataType,
                                        pd.Active,
                                        pd.Id);

            // need to delete olddefvalue, no matter what
            if (olddef.DefaultValue != null)
            {
                // The old default is deleted by value. This matches because add and delete convert
                // a DateTime to UTC the same way.
                DeletePropertyDefAttribute(olddef.Id,
                           (int)PropertyDefAttributeKind.DefaultValue, olddef.DefaultValue);
            }
            // add attribute with new default value
            if (pd.DefaultValue != null)
            {
                AddPropertyDefAttribute(pd.Id,
                           (int)PropertyDefAttributeKind.DefaultValue, pd.DefaultValue);
            }

            // old def value list will be empty if not in use
            if (olddef.UsageCount == 0)
            {
                // An unused definition loses its whole old list, so the list is replaced outright.
                // Example: with old {A, B}, new {B, C} and usage 0, A and B are deleted, then B
                // and C are added, leaving {B, C}.
                if (olddef.ValueList != null && olddef.ValueList.Length > 0)
                {
                    foreach (Object item in olddef.ValueList)
                    {
                        DeletePropertyDefAttribute(olddef.Id,
			                (int)PropertyDefAttributeKind.ValueListMember, item);
                    }
                }
            }
            else //olddef in use
            {
                // we delete the new values list because they may not exist and in
                // case they do exist we don't want duplicates in addPropDefAttribute
                if (pd.ValueList != null && pd.ValueList.Length > 0)
                {
                    // A definition in use keeps its old members. Example: with old {A, B} and new
                    // {B, C}, B and C are deleted first and then added again, leaving {A, B, C}.
                    foreach (Object item in pd.ValueList)
                    {
                        DeletePropertyDefAttribute(olddef.Id,
			                (int)PropertyDefAttributeKind.ValueListMember, item);
                    }
                }
            }

            // Both branches reach this loop, so the stored list always contains every member of
            // the new list.
            if (pd.ValueList != null && pd.ValueList.Length > 0)
            {
                foreach (Object item in pd.ValueList)
                {
                    AddPropertyDefAttribute(pd.Id,
			            (int)PropertyDefAttributeKind.ValueListMember, item);
                }
            }
	    }

        /// <summary>
        /// Builds a property definition from its definition row and the matching attribute rows
        /// </summary>
        /// <param name="currentdef"></param>
        /// <param name="attributeTable"></param>
        /// <returns></returns>        
        public static PropertyDefinition BuildPropertyDef(
                                                DataRow currentdef,
                                                DataTable attributeTable)
        {
            // Columns are read by position, so every procedure that feeds this method must return
            // the definition columns in this order.
            long id = (long)currentdef[0];
            // Only the group id may be a database null here. The other cast columns throw on one.
            long? groupId =
				Convert.IsDBNull(currentdef[1]) ? (long?)null : (long?)currentdef[1];
			long source = (long)currentdef[2];
			string systemName = (string)currentdef[3];
			// The entity class and dnExtension go through ToString, so a database null yields an
			// empty string instead of an exception.
			string entityClass = currentdef[4].ToString();
			string friendlyName = (string)currentdef[5];
			string description = (string)currentdef[6];
			string dataType = (string)currentdef[7];
			bool active = (bool)currentdef[8];
			string dnExtension = currentdef[9].ToString();
			int pdvUsageCount = (int)currentdef[10];

			object defValue = null;
			object[] valueList = null;

            // A null attribute table, as the PropertyGroups loaders pass, gives a definition with
            // no default and no value list.
            if (attributeTable != null)
			{
                // Select narrows the shared attribute table to this definition's rows, so one
                // result set can carry the attributes of many definitions.
                DataRow[] defnAttr =
                            attributeTable.Select("PropertyDefID = " + id);

                if (defnAttr != null && defnAttr.Length > 0)
                {
                    ArrayList alValueList = new ArrayList();
                    for (int i = 0; i < defnAttr.Length; i++)
                    {
                        // Column 1 holds the attribute kind and column 2 the value, which is
                        // converted to the definition's own data type.
                        object attrItem =
                                  DataUtils.ConvertSQLType(defnAttr[i][2], dataType);

                        // If several default rows exist, the last one wins. Rows of any other kind
                        // are ignored.
                        if ((int)PropertyDefAttributeKind.DefaultValue ==
                                                      (int)defnAttr[i][1])
                        {
                            defValue = attrItem;
                        }
                        else if ((int)PropertyDefAttributeKind.ValueListMember ==
                                                        (int)defnAttr[i][1])
                        {
                            alValueList.Add(attrItem);
                        }
                    }
                    // With no list members the value list stays null rather than becoming an empty
                    // array.
                    if (alValueList.Count > 0)
                        valueList = alValueList.ToArray();
                }
			}        
			return new PropertyDefinition(
							id,
							groupId,
							(PropertyDefSource)source,
							systemName,					
							entityClass,
							friendlyName,
							description,
							dataType,
							active,
							defValue,
							valueList,
							dnExtension,
							pdvUsageCount);			
		}
       
        /// <summary>
        /// Gets specific info about a given property definition id
        /// It includes property values (if defined)
        /// </summary>
        /// <param name="propertyDefId"></param>
        /// <returns></returns>
        public static PropertyDefinition GetPropertyDefinition(long propertyDefId)
		{
            PropertyDefinition pd = null;

            SqlParameter[] prams =
                    SqlParameterCache.GetSpParameterSet(GET_PROPERTY_DEF);
            prams[0].Value = propertyDefId;

            DataSet dataSetResult =
                    SqlAccess.ExecuteDataset(
                                CommandType.StoredProcedure, 
                                GET_PROPERTY_DEF, 
                                prams);

			// Table 0 holds the definition and table 1 its attributes. An unknown id gives an
			// empty table 0 and a null result, which the delete and update methods treat as a bad
			// id.
			DataTable propdefTable = dataSetResult.Tables[0];
			DataTable propattrTable = dataSetResult.Tables[1];            
            if (propdefTable.Rows.Count > 0)
			{
				pd = BuildPropertyDef(propdefTable.Rows[0], propattrTable);
			}
            return pd;
		}
        /// <summary>
        /// Find a custom or logval definition
        /// </summary>
        /// <param name="propertySetId"></param>
        /// <param name="propertyId"></param>
        /// <returns></returns>
        public static PropertyDefinition FindPropertyDef(
                    string propertySetId,
                    string propertyId,
                    string dataType,
                    EntityClass entityClassId)
        {            
            SqlParameter[] prams =
                 SqlParameterCache.GetSpParameterSet(FIND_PROPERTY_DEF, true);
			
            int pIndex = 0;
            // Slot 0 receives the status, so the lookup values start at index 1.
            prams[pIndex++].Direction = ParameterDirection.ReturnValue;
			prams[pIndex++].Value = propertySetId;
			prams[pIndex++].Value = propertyId;
            prams[pIndex++].Value = dataType; 
            prams[pIndex++].Value = entityClassId; 

            DataSet dataSetResult =
                     SqlAccess.ExecuteDataset(
                            CommandType.StoredProcedure, 
                            FIND_PROPERTY_DEF, 
                            prams);
			
			int e = (int)prams[0].Value;
			// Any nonzero code means not found and returns null instead of throwing.
			if (e != 0)
				return null;

			DataTable propdefTable = dataSetResult.Tables[0];
			DataTable propattrTable = dataSetResult.Tables[1];

			// With a zero code, only the first definition row is used, together with the
			// attributes from table 1.
			return BuildPropertyDef(propdefTable.Rows[0], propattrTable);						
        }
        /// <summary>
        /// Get a collection of definitions
        /// </summary>
        /// <param name="entityClassId"></param>
        /// <returns></returns>
        public static ArrayList GetPropertyDefinitions(
                    EntityClass entityClassId)
        {
			// Default sends false for all three option flags.
			return GetPropertyDefinitions(entityClassId, GetOptions.Default);
        }
		
        public static ArrayList GetPropertyDefinitions(
					EntityClass entityClassId,
					GetOptions options)
		{
			// The cast makes the entity class nullable, and no source is passed.
			return GetPropertyDefinitions((EntityClass?)entityClassId, null, options);
		}

        /// <summary>
        /// Get a collection of definitions
        /// </summary>
        /// <param name="entityClassId"></param>
        /// <param name="source"></param>
        /// <param name="options"></param>
        /// <returns></returns>
        public static ArrayList GetPropertyDefinitions(
					EntityClass? entityClassId,
                    PropertyDefSource? source,
					GetOptions options)
		{
            SqlParameter[] prams =
                   SqlParameterCache.GetSpParameterSet(GET_PROPERTY_DEFS);
            // Either the entity class or the source may be null.
            prams[0].Value = entityClassId;
            prams[1].Value = source;
			// Each flag is tested on its own. For IncludeInactive | CalculateUsage (0x5) the three
			// values are true, false and true.
			prams[2].Value = (options & GetOptions.IncludeInactive) > 0;
			prams[3].Value = (options & GetOptions.IncludeGroups) > 0;
			prams[4].Value = (options & GetOptions.CalculateUsage) > 0;
            
            DataSet dataSetResult =
                    SqlAccess.ExecuteDataset(
                                        CommandType.StoredProcedure, 
                                        GET_PROPERTY_DEFS, 
                                        prams);

			DataTable propdefTable = dataSetResult.Tables[0];
			DataTable propattrTable = dataSetResult.Tables[1];

            // The list is presized to the row count and keeps the procedure's row order, and every
            // row is paired with the same attribute table.
            ArrayList props = new ArrayList(propdefTable.Rows.Count);
            for (int i = 0; i < propdefTable.Rows.Count; ++i)
            {
                props.Add(BuildPropertyDef(propdefTable.Rows[i], propattrTable));
            }
		    return props;
		}
        /// <summary>
        /// Set active flag for given propertydef record
        /// </summary>
        /// <param name="propertyDefinitionId"></param>
        /// <param name="makeactive"></param>
		public static void ActivatePropertyDefinition(
												long propertyDefinitionId,
					                            bool makeactive)
		{            
            // No return code is read here, so this method reports nothing about the outcome beyond
            // exceptions from the call itself.
            SqlParameter[] prams =
                    SqlParameterCache.GetSpParameterSet(ACTIVATE_PROPERTY_DEF);
            prams[0].Value = propertyDefinitionId;
            prams[1].Value = makeactive;

            SqlAccess.ExecuteNonQuery(
                CommandType.StoredProcedure, 
                ACTIVATE_PROPERTY_DEF, prams);            
		}

        public static PropertyDefinition SetPropertyDefDisplayName(
                                                    long propDefId,
                                                    string newDisplayName)
        {
            SqlParameter[] prams =
                 SqlParameterCache.GetSpParameterSet(SET_PROPERTYDEF_DISP_NAME, true);
            
            int pIndex = 0;
            // Slot 0 receives the status, and a successful rename returns the updated definition
            // from the same call.
            prams[pIndex++].Direction = ParameterDirection.ReturnValue;
            prams[pIndex++].Value = propDefId;
            prams[pIndex++].Value = newDisplayName;

            DataSet dataSetResult =
                     SqlAccess.ExecuteDataset(
                            CommandType.StoredProcedure,
                            SET_PROPERTYDEF_DISP_NAME,
                            prams);

            int e = (int)prams[0].Value;
            switch (e)
            {                
                // Code 1 means an unknown id and carries the id as text. Every other code, not
                // only 0, builds the result from the first row of table 0.
                case 1:
                    throw new EncodableException(
                        CorePropertyErrCodes.BadPropertyDefId,
                             new string[] { propDefId.ToString() });
                case 0:
                default:
                    DataTable propdefTable = dataSetResult.Tables[0];
                    DataTable propattrTable = dataSetResult.Tables[1];
                    return BuildPropertyDef(propdefTable.Rows[0], propattrTable);
            }            
        }

        public static void AddPropertyDefAttribute(
                                            long propertyDefId,
                                            int attrKind, 
                                            object attrVal)
	    {
		    // The three-argument form passes a null attribute value id.
		    AddPropertyDefAttribute(propertyDefId, attrKind, attrVal, null);		
	    }
	    public static void AddPropertyDefAttribute(
                                            long propertyDefId,
                                            int attrKind,
                                            object attrVal,
                                            object attrValId)
	    {
            SqlParameter[] prams =
                        SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_DEF_ATTR);
            prams[0].Value = propertyDefId;
            prams[1].Value = attrKind;
            
            // ToUniversalTime converts Local and Unspecified kinds and leaves Utc values
            // unchanged, so stored DateTime attributes are in UTC.
            if (attrVal is DateTime)
            {
                attrVal = ((DateTime)attrVal).ToUniversalTime();
            }
            prams[2].Value = attrVal;
            prams[3].Value = attrValId;

            SqlAccess.ExecuteNonQuery(
                        CommandType.StoredProcedure, 
                        ADD_PROPERTY_DEF_ATTR, prams);			
	    }
		
		public static void DeletePropertyDefAttribute(
                                            long propertyDefId,
											int attrKind, 
											object attrVal)
		{
            SqlParameter[] prams =
                        SqlParameterCache.GetSpParameterSet(DELETE_PROPERTY_DEF_ATTR);
            prams[0].Value = propertyDefId;
            prams[1].Value = attrKind;
            // This is the same UTC conversion as in AddPropertyDefAttribute, so a delete by value
            // matches the value that was stored.
            if (attrVal is DateTime)
            {
                attrVal = ((DateTime)attrVal).ToUniversalTime();
            }
            prams[2].Value = attrVal;

            SqlAccess.ExecuteNonQuery(
                        CommandType.StoredProcedure, 
                        DELETE_PROPERTY_DEF_ATTR, prams);
		}             

	}
}
