/*
 * Turns one row of a data reader into a Dependency. It reads seven columns from index i onward and
 * advances i past them.
 */
using System;
using System.Data;

using Connectivity.Core.DataAccess;
using Connectivity.Core.DataAccess.Builders;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for DependencyBuilder.
	/// </summary>
	public class DependencyBuilder: Builder
	{
		#region Constructors
		public DependencyBuilder(){}
		#endregion

		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long associationId = dr.GetInt64(i++);
			// ToLocalTime treats a DateTime of unspecified kind as UTC and shifts it into the
			// server's local zone.
			DateTime createDate = dr.GetDateTime(i++).ToLocalTime();
			long createUserId = dr.GetInt64(i++);
			string createUserName = dr.GetSqlString(i++).ToString();
			long fromId = dr.GetInt64(i++);
			long toId = dr.GetInt64(i++);
			bool active = dr.GetSqlBoolean(i++).IsTrue;
			// Source is not read from the row. Every Dependency built here gets an empty string.
			string source = "";

			return new Dependency(associationId, createDate, createUserId, createUserName, fromId, toId, active, source);
		}
		#endregion
	}
}
