using System;
using System.Collections;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// This class is to help us build a collection of property definitions grouped
    /// by their property definition group id
    /// </summary>
    public class PropertyGroupWithDefinitionsBuilder : Builder
    {
        // keeps the property definitions of each group, keyed by the group id
        // {GroupId:{List of PropertyDefinition}}
        public Hashtable PropertyGroups = new Hashtable();
    
        public override object Build(DbDataReader dr, ref int i)
        {
            long propDefGroupId = dr.GetInt64(i++);
            long propDefId = dr.GetInt64(i++);
            int propDefTypeId = dr.GetInt32(i++);
            string propDefGuid = dr.GetGuid(i++).ToString();
            string name = dr.GetString(i++);
            string curOptions = dr.GetString(i++);
            string rngString = dr.GetString(i++);
            string unitOfMeasure = dr.GetString(i++);
            bool sexposed = dr.GetBoolean(i++);
            PropertyDefSource propertyDefSource = (PropertyDefSource) dr.GetInt64(i++);

            long majorVersionTypeID = dr.GetInt64(i++);

            if (!PropertyGroups.Contains(propDefGroupId))
                PropertyGroups.Add(propDefGroupId, new System.Collections.Generic.List<PropertyDefinition>());
            
            PropertyDefinition propDef = new PropertyDefinition(propDefId, majorVersionTypeID, propertyDefSource, name, propDefGuid, curOptions, rngString, unitOfMeasure, sexposed, null, null);
            
            ((System.Collections.Generic.List<PropertyDefinition>)PropertyGroups[propDefGroupId]).Add(propDef);
            
            return null;
        }

        public override int AddToArray(object o)
        {
            return -1;
        }
    }
}
