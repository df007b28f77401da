/*
 * Loads and saves property groups, each a named set of property definitions, through stored
 * procedures. BuildPropertyGroup turns a group row and an optional table of definition rows into a
 * PropertyGroup, building each definition through PropertyDefinitions.BuildPropertyDef without
 * attributes. GetAllPropertyGroups fetches the groups and then makes one more call per group for
 * its definitions. GetPropertyGroupsWithDefinitions instead hands a single procedure to a Director
 * with a builder. Adds and updates share AddorUpdatePropertyGroup, which reads a status code from
 * parameter 0 and maps it to exceptions.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    public class PropertyGroups
    {
        private const string GET_ALL_PROPERTY_GROUPS = "GetAllPropertyGroups";
        private const string GET_PROPERTYDEF_BY_GROUP = "GetPropertyDefByGroup";
        private const string GET_PROPERTY_GROUPS_WITH_DEFS = 
                                                "GetPropertyGroupsWithDefinitions";
        private const string ADDORUPDATE_PROPERTYGROUP = "AddorUpdatePropertyGroup";		
        private const string DELETE_PROPERTYGROUP = "DeletePropertyGroup";


        private static PropertyGroup BuildPropertyGroup(DataRow group, 
                                                        DataTable groupedDefs)
        {			
			// Group columns are read by position: id, display name, system name and active flag.
			long groupId = (long)group[0];
			string displayName = (string)group[1];
			string systemName = (string)group[2];
			bool active = (bool)group[3];
			
			PropertyDefinition[] propertyDefinitions = null;
			// Without a definitions table the group's definitions stay null. With one, each row
			// becomes a definition with no default value or value list, because no attribute table
			// is passed.
			if (groupedDefs != null)
			{
				propertyDefinitions = new PropertyDefinition[groupedDefs.Rows.Count];
				for (int i = 0; i < groupedDefs.Rows.Count; i ++)
				{					
					propertyDefinitions[i] = 
						PropertyDefinitions.BuildPropertyDef(groupedDefs.Rows[i], null);					
				}
			}
            return new PropertyGroup(groupId, 
                                     displayName, 
                                     systemName, 
                                     active, 
                                     propertyDefinitions);			
		}

        public static ArrayList GetAllPropertyGroups(
                                        EntityClass? entityclass)
        {
            ArrayList propertyGroups = new ArrayList();
            // No value is assigned to this parameter set, and the entity class filters only the
            // definitions fetched in step 2.
            SqlParameter[] prams =
                 SqlParameterCache.GetSpParameterSet(GET_ALL_PROPERTY_GROUPS);

            // 1. Get all the group level values
            DataSet dataSetResult =
                     SqlAccess.ExecuteDataset(
                        CommandType.StoredProcedure, 
                        GET_ALL_PROPERTY_GROUPS, 
                        prams);
			
            DataTable groupTable = dataSetResult.Tables[0];
            for (int i = 0; i < groupTable.Rows.Count; ++i)
            {                
                propertyGroups.Add(BuildPropertyGroup(groupTable.Rows[i], 
                                                                   null));
            }

            //2. Get the definitions of each group
            foreach (PropertyGroup grp in propertyGroups)
            {
                // This makes one more procedure call per group. ToArray with the element type
                // yields a typed array, which the cast to PropertyDefinition[] needs.
                grp.PropertyDefinitions = (PropertyDefinition[])
                    GetGroupedPropertyDefinitions(grp.Id, entityclass).ToArray(
                                                      typeof(PropertyDefinition));
            }

            //3. Add the ungrouped defs
            propertyGroups.Add(
                new PropertyGroup(
                    -1, string.Empty, string.Empty, true,
                    (PropertyDefinition[])
                    GetGroupedPropertyDefinitions(null, entityclass).ToArray(
                                                      typeof(PropertyDefinition))));
            return propertyGroups;
        }

        /// <summary>
        /// GetPropertyGroupsWithDefinitions
        /// </summary>
        /// <param name="entityClass"></param>
        /// <returns></returns>
        public static Hashtable GetPropertyGroupsWithDefinitions(
                                EntityClass? entityClass)
        {
            // The entity class is boxed into the argument array, or null when absent. The builder
            // is attached before Execute, and the method returns the builder's PropertyGroups
            // table.
            Director d = new Director(GET_PROPERTY_GROUPS_WITH_DEFS,
                                    new object[] { entityClass.HasValue ? entityClass.Value : (object)null });
            PropertyGroupWithDefinitionsBuilder loader = new PropertyGroupWithDefinitionsBuilder();
            d.AddResultSetBuilder(loader);

            d.Execute(Director.Options.NoObjectBasedSecurity);

            return loader.PropertyGroups;
        }


        public static ArrayList GetGroupedPropertyDefinitions(
                                    Nullable<long> groupID,
                                    Nullable<EntityClass> entityClass)
        {
            SqlParameter[] prams =
                 SqlParameterCache.GetSpParameterSet(GET_PROPERTYDEF_BY_GROUP);
            
            // The group and the entity class may each be null. The third argument is always true.
            prams[0].Value = groupID;
            prams[1].Value = entityClass;
            prams[2].Value = true;

            DataSet dataSetResult =
                     SqlAccess.ExecuteDataset(
                        CommandType.StoredProcedure, 
                        GET_PROPERTYDEF_BY_GROUP, 
                        prams);
			
            DataTable propdefTable = dataSetResult.Tables[0];
            ArrayList propdefs = new ArrayList(propdefTable.Rows.Count);
            for (int i = 0; i < propdefTable.Rows.Count; ++i)
            {
                // Definitions built here carry no default value or value list, because no
                // attribute table is passed.
                propdefs.Add(
                    PropertyDefinitions.BuildPropertyDef(
                                            propdefTable.Rows[i], null));
            }
            return propdefs;
        }

        public static PropertyGroup AddPropertyGroup(
                                        string displayName,
                                        string systemName,
                                        bool active,
                                        long[] propertyDefIds)
        {           
                // Passes null as the group id, where UpdatePropertyGroup passes the existing id.
                return AddorUpdatePropertyGroup(
                                displayName,
                                systemName,
                                active,
                                propertyDefIds,
                                null);          
        }

        public static PropertyGroup UpdatePropertyGroup(PropertyGroup propertyGroup)
        {
            // PropertyDefinitions must not be null. Only each definition's Id is sent, so other
            // changes made to those definitions are not saved here.
            long[] propDefIds =
                            new long[propertyGroup.PropertyDefinitions.Length];
            for (int j = 0; j < propertyGroup.PropertyDefinitions.Length; j++)
            {
                propDefIds[j] = propertyGroup.PropertyDefinitions[j].Id;
            }
            return AddorUpdatePropertyGroup(
                            propertyGroup.DisplayName,
                            propertyGroup.SystemName,
                            propertyGroup.Active,
                            propDefIds,
                            propertyGroup.Id);
        }


        internal static PropertyGroup AddorUpdatePropertyGroup(                    
                                        string displayName,
                                        string systemName,
                                        bool active,
                                        long[] propertyDefIds,
                                        Nullable<long> updateGroupId)
        {
            SqlParameter[] prams =
                 SqlParameterCache.GetSpParameterSet(ADDORUPDATE_PROPERTYGROUP, true);
            int pIndex = 0;
            // Slot 0 receives the status code, so the inputs start at index 1.
            prams[pIndex++].Direction = ParameterDirection.ReturnValue;
            prams[pIndex++].Value = displayName;
            prams[pIndex++].Value = systemName;
            prams[pIndex++].Value = active;
            // The definition ids go as one string built by DataUtils.ArrayToCommaDelimitedString,
            // not as separate parameters.
            prams[pIndex++].Value =
                            DataUtils.ArrayToCommaDelimitedString<long>(
                                        propertyDefIds);
            prams[pIndex++].Value = updateGroupId;

            DataSet dataSetResult =
                         SqlAccess.ExecuteDataset(
                            CommandType.StoredProcedure, 
                            ADDORUPDATE_PROPERTYGROUP, 
                            prams);
			
            int e = (int)prams[0].Value;
            // Codes 1 to 4 map to specific errors, and code 1 carries the display name. Case
            // labels match by value whatever their order, so any unlisted nonzero code reaches
            // default and throws DatabaseError.
            switch (e)
            {
                case 1:
                    throw new EncodableException(
                        CorePropertyErrCodes.PropertyGroupExists,
                        new string[] { displayName });
                case 2:
                    throw new EncodableException(
                            CorePropertyErrCodes.IncompatibleDataType);
                case 3:
                    throw new EncodableException(
                                CorePropertyErrCodes.BadPropertyGroupId);
                case 4:
                    throw new EncodableException(
                                CorePropertyErrCodes.BadPropertyDefId);
                default:
                    throw new EncodableException(CoreErrCodes.DatabaseError);
                case 0:
                // On success, table 0 holds the saved group row and table 1 its definitions, so
                // the returned group is built from what the procedure sent back.
                DataTable groupTable = dataSetResult.Tables[0];
                DataTable groupedDefs = dataSetResult.Tables[1];
                return BuildPropertyGroup(groupTable.Rows[0], groupedDefs);
            }
        }

        /// <summary>
        /// DeletePropertyGroup
        /// </summary>
        /// <param name="propertyGroupId"></param>
        public static void DeletePropertyGroup(long propertyGroupId)
        {
            SqlParameter[] prams =
            SqlParameterCache.GetSpParameterSet(DELETE_PROPERTYGROUP, true);
            int pIndex = 0;
            prams[pIndex++].Direction = ParameterDirection.ReturnValue;
            prams[pIndex++].Value = propertyGroupId;

            SqlAccess.ExecuteNonQuery(
                         CommandType.StoredProcedure, 
                         DELETE_PROPERTYGROUP, 
                         prams);
            
            // Only code 1 is an error and is reported with the id as text. 0 and every other code
            // return normally.
            int retval = (int)prams[0].Value;
            switch (retval)
            {
                case 1:
                    throw new EncodableException(
                        CorePropertyErrCodes.BadPropertyGroupId,
                            new string[] { propertyGroupId.ToString() });
                case 0:
                default:
                    return;
            }
        }
    }
}
