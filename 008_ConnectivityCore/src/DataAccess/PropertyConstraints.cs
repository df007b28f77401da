using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Collections;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.Util;
using System.Text;
using System.Resources;
using System.Reflection;
using System.Xml.Schema;
using System.Xml.Serialization;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess.Builders;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Manages the saving, deleting, updating, and selecting of property constraints.
    /// </summary>
    public class PropertyConstraints
    {
        private const string ADD_PROP_CONSTRAINT_SP = "AddPropConstraint";
        private const string ADD_PROP_CONSTRAINT_DEF_SP = "AddPropConstraintDef";
        private const string ADD_PROP_CONSTRAINT_DEF_ATTR_SP = "AddPropConstraintDefAttr";
        private const string ADD_PROP_CONSTRAINT_DEF_ATTR_KIND_SP = "AddPropConstraintDefAttrKind";
        private const string ADD_PROP_CONSTRAINT_VIOLATIONS_SP = "AddPropConstraintViolations";
        private const string DELETE_PROP_CONSTRAINT_SP = "DeletePropConstraint";
        private const string DELETE_PROP_CONSTRAINT_VIOLATIONS_SP = "DeletePropConstraintViolations";
        private const string DELETE_PROP_CONSTRAINT_VIOLATIONS_BY_PROP_CONSTRAINTID_SP = "DeletePropConstraintViolationsByPropConstraintId";
        private const string GET_ALL_PROP_CONSTRAINTS_SP = "GetAllPropConstraints";
        private const string GET_DEFAULT_PROP_CONSTRAINTS_SP = "GetDefaultPropConstraints";
        private const string GET_EFFECTIVE_PROP_CONSTRAINTS_BY_TYPEID_SP = "GetEffectivePropConstraintsByTypeId";
        private const string GET_PROP_CONSTRAINT_VIOLATIONS_SP = "GetPropConstraintViolations";
        private const string UPDATE_PROP_CONSTRAINT_SP = "UpdatePropConstraint";

        /// <summary>
        /// Initializes the property constraint subsystem.
        /// </summary>
        public static void Initialize()
        {
            InitializePropertyConstraintDefinitions();
        }

        /// <summary>
        /// Seeds the fixed constraint definitions 1 to 9 under attribute kind 1. The attribute kind
        /// is created first and each definition is added before its attribute list, so every row
        /// the procedures reference already exists. These IDs are hard-coded and must stay stable,
        /// because callers use them as constraint types.
        /// </summary>
        private static void InitializePropertyConstraintDefinitions()
        {
            // Display names are read from the PropertyConstraintResources resource set, which is
            // looked up in the assembly that called this method.
            ResourceManager resourceManager = new System.Resources.ResourceManager("Connectivity.Core.DataAccess.PropertyConstraintResources", Assembly.GetCallingAssembly());

            // first, create the constraint definition attribute kind
            AddPropertyConstraintDefinitionAttrKind(
                1L,
                "Supported Data Types");

            // now, create the constraint definitions themselves
            AddPropertyConstraintDefinition(
                1L,
                resourceManager.GetString("MinimumLength"));

            // Attribute kind 1 is "Supported Data Types". The value is a comma-delimited list of
            // SQL Server type names that this definition may be applied to.
            AddPropertyConstraintDefinitionAttrs(
                1L,
                1L,
                "varchar,nvarchar,text,ntext,char,nchar");

            AddPropertyConstraintDefinition(
                2L,
                resourceManager.GetString("MaximumLength"));

            AddPropertyConstraintDefinitionAttrs(
                2L,
                1L,
                "varchar,nvarchar,text,ntext,char,nchar");

            AddPropertyConstraintDefinition(
                3L,
                resourceManager.GetString("Case"));

            AddPropertyConstraintDefinitionAttrs(
                3L,
                1L,
                "varchar,nvarchar,text,ntext,char,nchar");

            AddPropertyConstraintDefinition(
                4L,
                resourceManager.GetString("Attachment"));

            // Attachment and DataSource (the next definition) accept every listed type, so they
            // are not limited to string, number or date properties.
            AddPropertyConstraintDefinitionAttrs(
                4L,
                1L,
                "binary,varbinary,char,varchar,nchar,nvarchar,datetime,smalldatetime,decimal,numeric,float,real,bigint,int,smallint,tinyint,money,smallmoney,bit,timestamp,uniqueidentifier,image,ntext,text,sql_variant");

            AddPropertyConstraintDefinition(
                5L,
                resourceManager.GetString("DataSource"));

            AddPropertyConstraintDefinitionAttrs(
                5L,
                1L,
                "binary,varbinary,char,varchar,nchar,nvarchar,datetime,smalldatetime,decimal,numeric,float,real,bigint,int,smallint,tinyint,money,smallmoney,bit,timestamp,uniqueidentifier,image,ntext,text,sql_variant");

            AddPropertyConstraintDefinition(
                6L,
                resourceManager.GetString("MinimumValue"));

            // Value bounds apply only to numeric SQL types, and the date bounds below apply only
            // to datetime and smalldatetime.
            AddPropertyConstraintDefinitionAttrs(
                6L,
                1L,
                "decimal,numeric,float,real,int,bigint,smallint,tinyint,money,smallmoney");

            AddPropertyConstraintDefinition(
                7L,
                resourceManager.GetString("MaximumValue"));

            AddPropertyConstraintDefinitionAttrs(
                7L,
                1L,
                "decimal,numeric,float,real,int,bigint,smallint,tinyint,money,smallmoney");

            AddPropertyConstraintDefinition(
                8L,
                resourceManager.GetString("MinimumDate"));

            AddPropertyConstraintDefinitionAttrs(
                8L,
                1L,
                "datetime,smalldatetime");

            AddPropertyConstraintDefinition(
                9L,
                resourceManager.GetString("MaximumDate"));

            AddPropertyConstraintDefinitionAttrs(
                9L,
                1L,
                "datetime,smalldatetime");
        }

        /// <summary>
        /// Adds a property constraint to the data store.
        /// </summary>
        /// <param name="propertyDefId">The ID of the property definition for which the constraint is defined.</param>
        /// <param name="entityTypeId">The type of entity to which the constraint applies. Pass -1 for all types.</param>
        /// <param name="constraintType">The type of constraint being defined.</param>
        /// <param name="expression">The expression to use to test the constraint.</param>
        /// <returns>A <c>PropertyConstraint</c> object defining the newly added constraint.</returns>
        public static PropertyConstraint AddPropertyConstraint(long propertyDefId, long entityTypeId, PropertyConstraintType constraintType, string expression)
        {
            DbDataReader reader = null;
            PropertyConstraint constraint = null;

            try
            {
                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(ADD_PROP_CONSTRAINT_SP);

                paramArray[0].Value = propertyDefId;
                // An entity type of -1 means "all types". It is stored as NULL rather than as -1,
                // so the procedure can tell a global constraint from a typed one.
                paramArray[1].Value = (entityTypeId == -1 ? DBNull.Value : (object)entityTypeId);
                // The enum is sent as its numeric value. Renumbering PropertyConstraintType would
                // change which stored rows match it.
                paramArray[2].Value = (long)constraintType;
                paramArray[3].Value = expression;

                reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, ADD_PROP_CONSTRAINT_SP, paramArray);

                // If the procedure returns no row, the method returns null rather than throwing.
                if (reader.Read())
                {
                    long id = reader.GetInt64(0);

                    // The procedure reports errors through a negative ID instead of raising them.
                    // -1 means this property already has a constraint of this definition.
                    if (id == -1)
                        throw new EncodableException((Enum)CorePropertyErrCodes.DuplicateConstraintDefForProperty);

                    // -2 means the constraint's definition does not list the property's data type
                    // among its supported types.
                    if (id == -2)
                        throw new EncodableException((Enum)CorePropertyErrCodes.IncompatibleDataType);

                    constraint = new PropertyConstraint(id, propertyDefId, entityTypeId, constraintType, expression);
                }
            }
            finally
            {
                // The reader is closed here even when a sentinel ID above throws, so the
                // connection is not left open.
                if (reader != null && reader.IsClosed == false)
                    reader.Close();
            }

            return constraint;
        }

        /// <summary>
        /// Adds a property constraint definition to the data store.
        /// </summary>
        /// <param name="constraintDefinitionId">The ID to assign to the constraint definition.</param>
        /// <param name="constraintDefinitionName">The name to be associated with the constraint definition.</param>
        public static void AddPropertyConstraintDefinition(long constraintDefinitionId, string constraintDefinitionName)
        {
            SqlParameter[] paramArray =
                SqlParameterCache.GetSpParameterSet(ADD_PROP_CONSTRAINT_DEF_SP);

            paramArray[0].Value = constraintDefinitionId;
            paramArray[1].Value = constraintDefinitionName;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROP_CONSTRAINT_DEF_SP, paramArray);
        }

        /// <summary>
        /// Adds a list of attribute values to a constraint definition.
        /// </summary>
        /// <param name="constraintDefinitionId">The ID of the constraint definition to which the attribute value list should be associated.</param>
        /// <param name="attrKindId">The ID of the attribute kind for which the associated value lists should be interpreted.</param>
        /// <param name="attrValueList">A comma-delimited list of attribute values to associated with the constraint definition.</param>
        public static void AddPropertyConstraintDefinitionAttrs(long constraintDefinitionId, long attrKindId, string attrValueList)
        {
            SqlParameter[] paramArray =
                SqlParameterCache.GetSpParameterSet(ADD_PROP_CONSTRAINT_DEF_ATTR_SP);

            paramArray[0].Value = constraintDefinitionId;
            paramArray[1].Value = attrKindId;
            paramArray[2].Value = attrValueList;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROP_CONSTRAINT_DEF_ATTR_SP, paramArray);
        }

        /// <summary>
        /// Adds a new constraint attribute kind to the data store.
        /// </summary>
        /// <param name="attrKindId">The ID of the new attribute kind.</param>
        /// <param name="attrKindName">The name of the new attribute kind.</param>
        public static void AddPropertyConstraintDefinitionAttrKind(long attrKindId, string attrKindName)
        {
            SqlParameter[] paramArray =
                SqlParameterCache.GetSpParameterSet(ADD_PROP_CONSTRAINT_DEF_ATTR_KIND_SP);

            paramArray[0].Value = attrKindId;
            paramArray[1].Value = attrKindName;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROP_CONSTRAINT_DEF_ATTR_KIND_SP, paramArray);
        }

        /// <summary>
        /// Adds a list of constraint failures to the data store.
        /// </summary>
        /// <param name="failures">An array of <c>PropertyConstraintFailure</c> objects defining the constraint failures to be added.</param>
        public static void AddPropertyConstraintFailures(PropertyConstraintFailure[] failures)
        {
            // A null or empty array is a no-op and no database call is made.
            if (failures != null && failures.Length > 0)
            {
                StringBuilder masterIds = new StringBuilder();
                StringBuilder propertyConstraintIds = new StringBuilder();

                for (int i = 0; i < failures.Length; i++)
                {
                    // The two lists stay position-aligned, so the procedure pairs them by index.
                    // For example, failures (master 10, constraint 3) and (master 11, constraint
                    // 5) produce "10,11" and "3,5".
                    masterIds.Append(failures[i].MasterId + ",");
                    propertyConstraintIds.Append(failures[i].PropertyConstraintId + ",");
                }

                // trim off the trailing commas
                string masterIdList = masterIds.ToString(0, masterIds.Length - 1);
                // At least one failure is guaranteed here, so each builder ends in a comma and
                // removing the last character is always in range.
                string propertyConstraintIdList = propertyConstraintIds.ToString(0, propertyConstraintIds.Length - 1);

                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(ADD_PROP_CONSTRAINT_VIOLATIONS_SP);

                paramArray[0].Value = masterIdList;
                paramArray[1].Value = propertyConstraintIdList;

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROP_CONSTRAINT_VIOLATIONS_SP, paramArray);
            }
        }

        /// <summary>
        /// Deletes a property constraint from the data store.
        /// </summary>
        /// <param name="propertyConstraintId">The id of the constraint to delete.</param>
        public static void DeletePropertyConstraint(long propertyConstraintId)
        {
            SqlParameter[] paramArray =
                SqlParameterCache.GetSpParameterSet(DELETE_PROP_CONSTRAINT_SP);

            paramArray[0].Value = propertyConstraintId;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_PROP_CONSTRAINT_SP, paramArray);
        }

        /// <summary>
        /// Deletes a list of constraint failures from the data store.
        /// </summary>
        /// <param name="masterIds">List of master ids for which constraint failures should be deleted.</param>
        public static void DeletePropertyConstraintFailures(long[] masterIds)
        {
            // A null or empty array returns without calling the procedure.
            if (masterIds != null && masterIds.Length > 0)
            {
                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(DELETE_PROP_CONSTRAINT_VIOLATIONS_SP);

                paramArray[0].Value = DataUtils.ArrayToCommaDelimitedString<long>(masterIds);

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_PROP_CONSTRAINT_VIOLATIONS_SP, paramArray);
            }

        }

        /// <summary>
        /// Deletes a list of constraint failures from the data store based on one or more property constraint IDs.
        /// </summary>
        /// <param name="propertyConstraintIds">List of property constraint IDs for which constraint failures should be deleted.</param>
        public static void DeletePropertyConstraintFailuresByConstraintIds(long[] propertyConstraintIds)
        {
            // A null or empty array returns without calling the procedure.
            if (propertyConstraintIds != null && propertyConstraintIds.Length > 0)
            {
                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(DELETE_PROP_CONSTRAINT_VIOLATIONS_BY_PROP_CONSTRAINTID_SP);

                paramArray[0].Value = DataUtils.ArrayToCommaDelimitedString<long>(propertyConstraintIds);

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_PROP_CONSTRAINT_VIOLATIONS_BY_PROP_CONSTRAINTID_SP, paramArray);
            }

        }

        /// <summary>
        /// Gets a constraint by id.
        /// </summary>
        /// <param name="propertyConstraintId">The id of the property constraint.</param>
        /// <returns>A <c>PropertyConstraint</c> object defining the property constraint indicated by <c>propertyConstraintId</c>.</returns>
        public static PropertyConstraint GetPropertyConstraintById(long propertyConstraintId)
        {
            // This fetches every constraint from the database on each call and scans them in
            // order. It returns null when no ID matches.
            ArrayList constraints = GetAllPropertyConstraints();
            foreach (PropertyConstraint constraint in constraints)
            {
                if (constraint.Id == propertyConstraintId)
                    return constraint;
            }

            return null;
        }

        /// <summary>
        /// Gets a list of all property constraints defined in the system.
        /// </summary>
        /// <returns>The list of all defined constraints.</returns>
        public static ArrayList GetAllPropertyConstraints()
        {
            Director director = new Director(GET_ALL_PROP_CONSTRAINTS_SP);
            Builder builder = new PropertyConstraintBuilder();
            director.AddResultSetBuilder(builder);
            // Constraints are read without per-object security filtering, so every caller sees the
            // full set.
            director.Execute(Director.Options.NoObjectBasedSecurity);

            // The builder's results are copied into a new ArrayList, so callers can change the
            // returned list without affecting the builder.
            return new ArrayList(builder.Array);
        }

        /// <summary>
        /// Gets a list of all default property constraints defined in the system.
        /// </summary>
        /// <returns>The list of all defined default constraints.</returns>
        public static ArrayList GetDefaultPropertyConstraints()
        {
            Director director = new Director(GET_DEFAULT_PROP_CONSTRAINTS_SP);
            Builder builder = new PropertyConstraintBuilder();
            director.AddResultSetBuilder(builder);
            director.Execute(Director.Options.NoObjectBasedSecurity);

            return new ArrayList(builder.Array);
        }

        /// <summary>
        /// Get a list of all property constraints which are effective for a specific entity type id.
        /// </summary>
        /// <param name="entityTypeId">The entity type for which the effective constraints are defined.</param>
        /// <returns>An arry list of all effective constraints.</returns>
        public static ArrayList GetEffectivePropertyConstraintsByEntityTypeId(long entityTypeId)
        {
            // Parameters are passed by position, so their order must match the procedure's
            // parameter order.
            object[] paramArray =
                new object[] { entityTypeId };

            Director director = new Director(GET_EFFECTIVE_PROP_CONSTRAINTS_BY_TYPEID_SP, paramArray);
            Builder builder = new PropertyConstraintBuilder();
            director.AddResultSetBuilder(builder);
            director.Execute(Director.Options.NoObjectBasedSecurity);

            return new ArrayList(builder.Array);
        }

        /// <summary>
        /// Gets a list of constraint failures for a list of master ids.
        /// </summary>
        /// <param name="masterIds">An array containing the list of master ids for which constraint failures should be retrieved.</param>
        /// <returns>A list of <c>PropertyConstraintFailure</c> objects indicating the failures linked to the supplied master ids.</returns>
        public static ArrayList GetPropertyConstraintFailures(long[] masterIds)
        {
            DbDataReader reader = null;
            ArrayList failures = new ArrayList();

            try
            {
                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(GET_PROP_CONSTRAINT_VIOLATIONS_SP);

                paramArray[0].Value =
                    DataUtils.ArrayToCommaDelimitedString<long>(masterIds);

                reader = SqlAccess.ExecuteReader(
                    CommandType.StoredProcedure,
                    GET_PROP_CONSTRAINT_VIOLATIONS_SP,
                    paramArray);

                // Column 0 holds the master ID and column 1 the constraint ID. The constructor
                // takes them in the opposite order.
                while (reader.Read())
                {
                    long masterId = reader.GetInt64(0);
                    long propertyConstraintId = reader.GetInt64(1);

                    failures.Add(new PropertyConstraintFailure(propertyConstraintId, masterId));
                }
            }
            finally
            {
                if (reader != null && reader.IsClosed == false)
                    reader.Close();
            }

            return failures;
        }

        /// <summary>
        /// Updates a property constraint.
        /// </summary>
        /// <param name="propertyConstraintId">The id of the constraint to update.</param>
        /// <param name="expression">The test expression for the constraint.</param>
        /// <returns>A <c>PropertyConstraint</c> object defining the property constraint indicated by <c>propertyConstraintId</c> and containing the new built expression.</returns>
        public static PropertyConstraint UpdatePropertyConstraint(long propertyConstraintId, string expression)
        {
            DbDataReader reader = null;
            PropertyConstraint constraint = null;

            try
            {
                SqlParameter[] paramArray =
                    SqlParameterCache.GetSpParameterSet(UPDATE_PROP_CONSTRAINT_SP);

                paramArray[0].Value = propertyConstraintId;
                paramArray[1].Value = expression;

                reader = SqlAccess.ExecuteReader(
                    CommandType.StoredProcedure,
                    UPDATE_PROP_CONSTRAINT_SP,
                    paramArray);

                // No returned row means the ID does not exist, so BadId is thrown instead of
                // returning null.
                if (reader.Read())
                {
                    // Column 0 is not read. The ID comes from the argument, and the expression
                    // comes from the caller, not from the row.
                    long propDefId = reader.GetInt64(1);
                    long entityTypeId = reader.GetInt64(2);
                    long constraintType = reader.GetInt64(3);

                    constraint = new PropertyConstraint(propertyConstraintId, propDefId, entityTypeId, (PropertyConstraintType)constraintType, expression);
                }
                else
                {
                    throw new CoreException(Core.Exceptions.CoreErrCodes.BadId);
                }
            }
            finally
            {
                if (reader != null && reader.IsClosed == false)
                    reader.Close();
            }

            return constraint;
        }
    }
}
