/*
 * Turns one row of a data reader into a Label. It reads eight columns from index i onward and
 * advances i past them.
 */
using System;
using System.Data;

using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for LabelBuilder.
	/// </summary>
	public class LabelBuilder : Builder
	{

		#region Constructors
		public LabelBuilder(){}
		#endregion

		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long labelId = dr.GetInt64(i++);
			string name = dr.GetSqlString(i++).ToString();
			DateTime createDate = dr.GetDateTime(i++).ToLocalTime();
			long createUserId = dr.GetInt64(i++);
			string createUserName = dr.GetSqlString(i++).ToString();
			bool system = dr.GetSqlBoolean(i++).IsTrue;
			// A NULL description stays null rather than becoming an empty string. The following
			// i++ skips the column either way.
			string description = !dr.IsDBNull(i) ? dr.GetSqlString(i).ToString() : null; 
			i++;
			int labelUseCountForUser=dr.GetInt32(i++);

			// The constructor takes system before name, which is not the column order.
			return new Label(labelId, createDate, createUserId, createUserName, system, name, description,labelUseCountForUser);
		}
		#endregion
	}
}
