using System;
using System.Collections.Specialized;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.DataAccess.Builders
{
    // builder class for building a grouping of entities
    public class GroupingBuilder : Builder
    {
        private HybridDictionary hdBuilders;    // hash of the real builder objects
        private HybridDictionary hdXref;        // cross-ref from index of group to index within the real builders
                                                // array

        // ctor
        public GroupingBuilder(
                    Builder realBuilder,       // the real type of builder for the entity being built
                    long[] groupByIDs)          // the unique ids we'll group by
        {
            if (realBuilder == null
                    || groupByIDs == null
                    || groupByIDs.Length == 0)
            {
                // A grouping builder needs at least one group id, since every row is routed to a
                // per-group builder.
                throw new ArgumentException();
            }

            // create the dictionary of builders, one for each group
            hdBuilders = new HybridDictionary(groupByIDs.Length);
            hdXref = new HybridDictionary();

            for (int i = 0; i < groupByIDs.Length; ++i)
            {
                // Each group gets its own instance of the real builder's type, which needs a
                // public parameterless constructor. A duplicate id makes Add throw.
                hdBuilders.Add(groupByIDs[i],
                        Activator.CreateInstance(realBuilder.GetType()));
            }
        }

        // adds the object to the appropriate sub-element
        public override int AddToArray(object o)
        {
            int index = -1;

            // better be an EntityWithGroupByValue
            if (o is EntityWithGroupByValue)
            {
                EntityWithGroupByValue ewgbv = o as EntityWithGroupByValue;

                // add the wrapped object to this builder's own array
                index = base.AddToArray(o);

                // get the right builder
                int realIndex = ((Builder)hdBuilders[ewgbv.groupByValue]).AddToArray(ewgbv.entity);

				// This maps the outer index to the index within that group's builder; for example,
				// outer index 5 may be item 2 of group 7.
				hdXref.Add(index, realIndex);
            }
            else
            {
                throw new ArgumentException();
            }

            return index;
        }

        // get the builder for a specific group
        public Builder GroupBuilder(long groupByID)
        {
            return ((Builder)hdBuilders[groupByID]);
        }

        // build the object (defined here for easier passing off to the real sub-builder)
        public override object Build(DbDataReader dr, ref int i)
        {
            // The group id must come before the entity's own columns, because i moves past it
            // before the real builder reads.
            long groupByValue = dr.GetInt64(i++);
            object entity = ((Builder)hdBuilders[groupByValue]).Build(
                                            dr, 
                                            ref i);

            // return a wrapping struct
            return new EntityWithGroupByValue() {
                groupByValue = groupByValue,
                entity = entity
            };
        }
    }
}
