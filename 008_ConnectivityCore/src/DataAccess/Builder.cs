using System;
using System.Data.SqlClient;
using System.Data.Common;
using System.Collections;

namespace Connectivity.Core.DataAccess
{
    /// Abstract base class for entity builders.
    /// This class also has the array of built objects
    public abstract class Builder
    {
        /// <summary>
        /// This collection holds every built object in the order it was added; subclasses add to it
        /// through AddToArray.
        /// </summary>
        private ArrayList m_array;

        // build a single instance
        public abstract object Build(
                    DbDataReader dr,
                    ref int i);

        // get the array of all the built instances
        public ArrayList Array
        {
            get
            {
                return m_array;
            }
        }

        // ctor
        public Builder()
        {
            m_array = new ArrayList();
        }

        // add a built entity to the array
        public virtual int AddToArray(object o)
        {
            // Returns the index of the new item, which GroupingBuilder records to map it to the
            // index in the per-group builder.
            return m_array.Add(o);
        }
    }
}
