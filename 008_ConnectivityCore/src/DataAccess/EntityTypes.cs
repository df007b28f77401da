using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data;
using System.Security;

using Exceptions = Connectivity.Core.Exceptions;
using Objs = Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess.Builders;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// DataAccess class for EntityType
    /// </summary>
    public class EntityTypes
    {
        // Constants for Stored Procedure method names
        //
        private const string ADD_ENTITY_TYPE_SP = "AddEntityType";
        /// <summary>
        /// These names must match the stored procedures, because SqlParameterCache looks up their
        /// parameter sets by name.
        /// </summary>
        private const string DEL_ENTITY_TYPE_SP = "DeleteEntityType";
        private const string GET_ENTITY_TYPE_BYID_SP = "GetEntityTypeById";
        private const string GET_ENTITY_TYPEIDS_WHERE_PROP_CONSTRAINT_IS_EFFECTIVE_SP = "GetEntityTypeIdsWherePropertyConstraintIsEffective";
        private const string GET_ALL_ENTITY_TYPES_SP = "GetAllEntityTypes";
        private const string UPDATE_ENTITY_TYPE_SP = "UpdateEntityType";
        private const string GET_ALL_TIPITERATIONS_BY_TYPEID_SP = "GetAllTipIterationsByEntityTypeId";

        /// <summary>
        /// Creates a EntityType object in the database with the specified name
        /// and required by system flag.  The new object is returned, but if the
        /// reqSys flag in on, and the name already exists, a reference to the already
        /// existing type is returned.  If the reqsys flag is off and the name already exists
        /// a UniqueNameException is thrown
        /// </summary>
        /// <param name="name">Entity type name</param>
        /// <param name="requiredBySystem">
        /// Required by system flag, if true then either create the type,
        /// or if allready exist return a reference to it, other wise throw and exception
        /// </param>
        /// <returns></returns>
        public static Objs.EntityType AddEntityType(String name, bool requiredBySystem, Objs.EntityClass entityClassId)
        {
            // The name is validated before the duplicate lookup, so null, blank or over-long names
            // fail with a parameter error and not a duplicate error.
            TypeNameValidation(name);

            // The lookup loads every entity type and compares names with ordinal, case-sensitive
            // equality, so names differing only in case are not seen as duplicates here.
            Objs.EntityType entityType = FindEntityTypeByName(name);

            if (entityType != null)
            {
                // System-required callers may ask for the same type again and get back the
                // existing one; this lets a required type be ensured more than once without an
                // error.
                if (requiredBySystem)
                {
                    return entityType;
                }
                else
                {
                    throw new Exceptions.EncodableException(Exceptions.CorePropertyErrCodes.DuplicateName);
                }
            }

            // Call thru to the data layer with the information for 
            // a new type object.
            SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(ADD_ENTITY_TYPE_SP);
            // Parameter positions follow the stored procedure's declared order: name, required
            // flag, then entity class id.
            parameters[0].Value = name;
            parameters[1].Value = requiredBySystem;
            parameters[2].Value = (long)entityClassId;

            // The stored procedure returns the new id as a scalar; the unboxing cast requires it
            // to come back as a bigint.
            long newTypeId = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, ADD_ENTITY_TYPE_SP, parameters);

            return new Objs.EntityType(newTypeId, name, requiredBySystem, entityClassId);
        }


        /// <summary>
        /// Removes type for the database by type id
        /// The stored procedure will return any iteration ids of the 
        /// iterations that the type is used in
        /// </summary>
        /// <param name="entityTypeId">Entity type id of type to delete</param>
        public static Exceptions.Restrictions DeleteEntityType(long entityTypeId)
        {
            // Deletes the type and returns the iterations whose property definitions still use it;
            // an empty list means nothing referenced the type.
            Exceptions.Restrictions restrictions = new Exceptions.Restrictions();

            Objs.EntityType type = GetEntityTypeById(entityTypeId);
            
            if (type != null)
            {
                // System types are never deleted, and a missing id is reported as BadId instead of
                // being ignored.
                if (type.IsSystem)
                {
                    throw new Exceptions.CoreException(Exceptions.CoreErrCodes.SystemTypeNotEditable);
                }

                DbDataReader result = null;
                try
                {
                    // Call thru to the data layer to delete the type.
                    SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(DEL_ENTITY_TYPE_SP);
                    parameters[0].Value = entityTypeId;

                    result = SqlAccess.ExecuteReader(CommandType.StoredProcedure, DEL_ENTITY_TYPE_SP, parameters);
                    while (result.Read())
                    {
                        // This will pass back the iteration ID for any iteration that has a prop def that is using
                        // this Entity Type.
                        long restrictionIterationID = result.GetInt64(0);
                        // The iteration id fills both id positions of the restriction; 1 is passed
                        // as the restriction kind.
                        restrictions.Add(new Exceptions.Restriction(1, restrictionIterationID, entityTypeId, restrictionIterationID));
                    }
                }
                finally
                {
                    // The reader is closed in finally so its connection is released even when
                    // reading a row throws.
                    if (result != null && !result.IsClosed)
                        result.Close();
                }
            }
            else
            {
                throw new Exceptions.CoreException(Exceptions.CoreErrCodes.BadId);
            }

            return restrictions;
        }


        /// <summary>
        /// Gets a type object with the specified id 
        /// </summary>
        /// <param name="entityTypeId">EntityType identifier</param>
        public static Objs.EntityType GetEntityTypeById(long entityTypeId)
        {
            object[] input = { entityTypeId };
            Director dir = new Director(GET_ENTITY_TYPE_BYID_SP, input);

            Builder ebuilder = new EntityTypeBuilder();

            dir.AddResultSetBuilder(ebuilder);

            dir.Execute(Director.Options.NoObjectBasedSecurity);

            // Zero rows or more than one row both come back as null; callers use null to mean the
            // id was not found.
            if (ebuilder.Array.Count != 1)
                return null;

            return ebuilder.Array[0] as Objs.EntityType;
        }


        /// <summary>
        /// Returns the ids of the entity types where the given property constraint is effective
        /// </summary>
        /// <returns>An array of type ids</returns>
        public static ArrayList GetEntityTypeIdsWherePropertyConstraintIsEffective(long propertyConstraintId)
        {
            DbDataReader reader = null;
            ArrayList ids = new ArrayList();

            try
            {
                SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(GET_ENTITY_TYPEIDS_WHERE_PROP_CONSTRAINT_IS_EFFECTIVE_SP);
                
                parameters[0].Value = propertyConstraintId;

                reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ENTITY_TYPEIDS_WHERE_PROP_CONSTRAINT_IS_EFFECTIVE_SP, parameters);
                // Each row holds one bigint type id; an empty result gives an empty list, never
                // null.
                while (reader.Read())
                {
                    ids.Add(reader.GetInt64(0));
                }
            }
            finally
            {
                if (reader != null && !reader.IsClosed)
                {
                    reader.Close();
                }
            }

            return ids;
        }

        /// <summary>
        /// Returns all type objects in the database
        /// </summary>
        /// <returns>An arraylist of type objects</returns>
        public static ArrayList GetAllEntityTypes()
        {
            Director dir = new Director(GET_ALL_ENTITY_TYPES_SP);

            Builder ebuilder = new EntityTypeBuilder();

            dir.AddResultSetBuilder(ebuilder);

            dir.Execute(Director.Options.NoObjectBasedSecurity);

            // Copies the builder's results into a new list, so callers can change it without
            // touching the builder.
            return new ArrayList(ebuilder.Array);
        }


        /// <summary>
        /// Updates the name of a type object.
        /// If the new name already exists this function thows a uniqueNameException
        /// Therefore the type object now has the new name
        /// </summary>
        public static Exceptions.Restrictions UpdateEntityType(Objs.EntityType entityType)
        {
            // The name is validated and checked for duplicates before the update runs; a clash
            // with the type's own current name is allowed.
            TypeNameValidation(entityType.Name);

            Exceptions.Restrictions restrictions = new Exceptions.Restrictions();

            Objs.EntityType currentType = FindEntityTypeByName(entityType.Name);
            if (currentType != null && currentType.Id != entityType.Id)
            {
                throw new Exceptions.EncodableException(Exceptions.CorePropertyErrCodes.DuplicateName);
            }

            DbDataReader result = null;

            try
            {

                SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(UPDATE_ENTITY_TYPE_SP);
                parameters[0].Value = entityType.Id;
                parameters[1].Value = entityType.Name;

                // The update goes through a reader because the procedure returns ids of iterations
                // using this type, in the same form as delete.
                result = SqlAccess.ExecuteReader(CommandType.StoredProcedure, UPDATE_ENTITY_TYPE_SP, parameters);
                while (result.Read())
                {
                    // This will pass back the iteration ID for any iteration that has a prop def that is using
                    // this Entity Type.
                    long restrictionIterationID = result.GetInt64(0);
                    restrictions.Add(new Exceptions.Restriction(1, restrictionIterationID, entityType.Id, restrictionIterationID));
                }

            }
            finally
            {
                if (result != null && !result.IsClosed)
                    result.Close();
            }

            return restrictions;
        }

        /// <summary>
        /// This method returns the current Tip Iteration for any object using the 
        /// given Entity Type.
        /// </summary>
        /// <param name="entityTypeId">The EntityTypeId to filter by.</param>
        /// <returns>A List of Objs.Iteration objects, each representing the current Tip for 
        /// a given object that is using the Entity Type specified.</returns>
        public static List<Objs.Iteration> GetAllTipIterationsByEntityTypeId(long entityTypeId)
        {
            List<Objs.Iteration> iterations = new List<Objs.Iteration>();
            DbDataReader reader = null;
            try
            {
                SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(GET_ALL_TIPITERATIONS_BY_TYPEID_SP);
                parameters[0].Value = entityTypeId;

                reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_TIPITERATIONS_BY_TYPEID_SP, parameters);
                while (reader.Read())
                {
                    // Rip it apart piecemeal.
                    long itCID = reader.GetInt64(0);
                    long itSID = reader.GetInt64(1);
                    int itVersion = reader.GetInt32(2);
                    string itLabel = reader.GetString(3);
                    DateTime itModTime = reader.GetDateTime(4);
                    long itModUser = reader.GetInt64(5);
                    string itModUsername = reader.GetString(6);
                    bool itCurrent = reader.GetBoolean(7);

                    // And then build a new object and add it to the List.
                    iterations.Add(new Objs.Iteration(itCID, itModTime, itModUser, itModUsername, itCurrent, itSID, itVersion, itLabel, entityTypeId, false));
                }
            }
            finally
            {
                if (reader != null && !reader.IsClosed)
                    reader.Close();
            }

            return iterations;
        }


        /// <summary>
        /// Validates a typeName making sure it is not null, empty, and its length is less than 50.
        /// </summary>
        /// <param name="name">The type name to validate.</param>
        private static void TypeNameValidation(String name)
        {
            if (name == null)
            {
                throw new Exceptions.CoreException(Exceptions.CoreErrCodes.IllegalNullParam);
            }

            // A name made only of whitespace is refused, but a valid name keeps its leading and
            // trailing spaces, and those count toward the limit.
            if (name.Trim().Length == 0)
            {
                throw new Exceptions.EncodableException(Exceptions.CoreErrCodes.IllegalInputParam);
            }

            // Up to 50 characters are accepted; 51 or more are refused.
            if (name.Length > 50)
            {
                throw new Exceptions.EncodableException(Exceptions.CoreErrCodes.IllegalInputParam);
            }
        }

        /// <summary>
        /// Find a type in the database by name
        /// </summary>
        /// <param name="name">Type name</param>
        /// <returns></returns>
        private static Objs.EntityType FindEntityTypeByName(String name)
        {
            foreach (Objs.EntityType o in GetAllEntityTypes())
            {
                if (o.Name == name)
                {
                    return o;
                }
            }

            return null;
        }
    }
}
