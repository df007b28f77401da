/*
 * Builds path strings from reader rows and keeps each path's id in a hashtable, so a later lookup
 * by position can return that id. Cloaking or semi-cloaking a position clears its entry in the
 * inherited Array, after which the lookup yields -1.
 */
using System;
using Connectivity.Core.DataAccess;

namespace Connectivity.Document.DataAccess
{
    public class PathBuilder : EntityBuilder, ISemiCloakedBuilder, ICloakedBuilder
    {
        private System.Collections.Hashtable m_hash = new System.Collections.Hashtable();
        public PathBuilder():base()
        {
        }

        public override object Build(
            System.Data.Common.DbDataReader dr,
            ref int i)
        {
            string s = dr.GetSqlString(i++).ToString();
            long id = dr.GetInt64(i++);
            // If the same path appears on two rows, only the id from the later row is kept.
            m_hash[s] = id;
            return s;
        }

        public override long[] GetObjectIds(int index)
        {
            string s = (string)Array[index];
            // A null entry means the position was cloaked, so -1 stands in for the id.
            if (s != null)
            {
                long[] ids = { (long)m_hash[s] };
                return ids;
            }
            else
            {
                long[] ids = { -1 };
                return ids;
            }
        }

        public override void MakeCloaked(int index)
        {
            Array[index] = null;
        }

        public void MakeSemiCloaked(int index)
        {
            Array[index] = null;
        }
    }
}
