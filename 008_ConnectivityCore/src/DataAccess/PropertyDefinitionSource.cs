/*
 * Seeds the property definition source lookup by calling one stored procedure for each listed
 * PropertyDefSource member, passing the enum value with its display name.
 */
using System.Data;
using System.Data.SqlClient;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.DataAccess
{
    internal class PropertyDefinitionSource
	{
		private const string ADD_PROPERTY_DEF_SOURCE =
                                        "AddPropertyDefinitionSource";

        public static void Initialize()
        {
            // Only these four members are seeded, and a new PropertyDefSource member would need
            // its own call here to get a row.
            AddPropertyDefinitionSource(PropertyDefSource.System, "System");
            AddPropertyDefinitionSource(PropertyDefSource.Derived, "Derived");
            AddPropertyDefinitionSource(PropertyDefSource.Custom, "Custom");
            AddPropertyDefinitionSource(PropertyDefSource.Group, "Group");
        }

        private static void AddPropertyDefinitionSource(PropertyDefSource sourceId,
														string sourceName)
		{           
            SqlParameter[] prams =
                    SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_DEF_SOURCE);
            // Values are assigned by index, so the id must come before the name, matching the
            // order of the procedure's parameter set.
            prams[0].Value = sourceId;
            prams[1].Value = sourceName;

            SqlAccess.ExecuteNonQuery(
                        CommandType.StoredProcedure, 
                        ADD_PROPERTY_DEF_SOURCE, prams);
		}
	}
}
