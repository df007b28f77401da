/*
 * Wraps one builder per group key so that rows carrying a leading group column can be built into a
 * single result list while each entity is also kept in the builder for its group. Build reads the
 * key, hands the remaining columns to that group's builder and returns an EntityWithGroupByValue.
 * AddToArray stores the wrapper in this builder's own array, stores the bare entity in the group
 * builder, and records which inner index goes with each outer index. GetObjectIds and MakeCloaked
 * then use that record to forward an outer index to the right group builder. A wrapper has to come
 * from Build before it can be passed to AddToArray.
 */
using System;
using System.Data;
using System.Collections.Specialized;
using System.Data.SqlClient;
using System.Data.Common;

namespace Connectivity.Core.DataAccess.Builders
{
    /// <summary>
    /// Pairs a built entity with the group key read just before it, so AddToArray knows which group
    /// builder receives it.
    /// </summary>
    internal class EntityWithGroupByValue
    {
        internal long groupByValue;
        internal object entity;

        public EntityWithGroupByValue()
        {
        }
    }

    public class GroupingEntityBuilder
        : EntityBuilder
    {
        /// <summary>
        /// Keyed by boxed long group IDs, so lookups must use long keys; an int key of the same
        /// value would not match.
        /// </summary>
        private HybridDictionary hdBuilders;
        /// <summary>
        /// Maps each index in this builder's array to the index the entity got inside its group
        /// builder.
        /// </summary>
        private HybridDictionary hdXref;

        /// <summary>
        /// realBuilder is used only for its runtime type, which therefore needs a public
        /// parameterless constructor. A repeated ID makes HybridDictionary.Add throw
        /// ArgumentException.
        /// </summary>
        public GroupingEntityBuilder(EntityBuilder realBuilder, long[] groupByIDs)
        {
            if( realBuilder == null || groupByIDs == null || groupByIDs.Length == 0)
                throw new ArgumentException();

            hdBuilders = new HybridDictionary(groupByIDs.Length);
            hdXref = new HybridDictionary();

            for(int i = 0; i <= groupByIDs.Length - 1; i++)
            {
                hdBuilders.Add(groupByIDs[i], Activator.CreateInstance(realBuilder.GetType()));
            }
        }

        public override int AddToArray(object o)
        {
            int newIndex = -1;

            if( o is EntityWithGroupByValue)
            {
                EntityWithGroupByValue ewgbv = o as EntityWithGroupByValue;
                newIndex = base.AddToArray(o);
                // A groupByValue that was not among the constructor's IDs finds no builder, and
                // this call then throws NullReferenceException.
                int subIndex = ((EntityBuilder)hdBuilders[ewgbv.groupByValue]).AddToArray(ewgbv.entity);
                // For example, if groups 7, 9, 7 are added and come back as outer indexes 0, 1, 2,
                // the inner indexes recorded are 0, 0, 1.
                hdXref.Add(newIndex, subIndex);
            }
            else
                throw new ArgumentException();

            return newIndex;
        }

        public EntityBuilder GroupBuilder(long groupByID)
        {
            return (EntityBuilder)hdBuilders[groupByID];
        }

        public override long[] GetObjectIds(int index)
        {
            int i = (int)index;
            long groupBy = ((EntityWithGroupByValue)Array[i]).groupByValue;
            int subIndex = (int)hdXref[i];

            return ((EntityBuilder)hdBuilders[groupBy]).GetObjectIds(subIndex);
        }

        public override void MakeCloaked(int index)
        {
            int i = (int)index;
            long groupBy = ((EntityWithGroupByValue)Array[i]).groupByValue;
            int subIndex = (int)hdXref[i];

            ((EntityBuilder)hdBuilders[groupBy]).MakeCloaked(subIndex);
        }

        public override object Build(DbDataReader dr, ref int i)
        {
            // The group key is the column at i; i is advanced first so the group builder starts on
            // the next column and leaves i past its own columns.
            long groupByValue = dr.GetInt64(i++);
            object o = ((EntityBuilder)hdBuilders[groupByValue]).Build(dr, ref i);
            return new EntityWithGroupByValue { groupByValue = groupByValue, entity = o };
        }
    }
}
