using System;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Just a builder for a Double element.
	/// </summary>
	public class DoubleBuilder : Builder
	{
		public DoubleBuilder()
		{}

        public override object Build(DbDataReader dr, ref int i)
        {
            return dr.GetDouble(i++);
        }
	}
}
