/*
 * Reads nine consecutive columns of a row into a FileAssociationBase, advancing the caller's ref
 * column index past each one. It turns the association-type flag into an AssociationTypeEnum and
 * NULL text into empty strings.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	public class FileAssociationBaseBuilder : Builder
	{
		public FileAssociationBaseBuilder() {}
		
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long idBase =			dr.GetInt64(i++);
			DateTime createDate =	dr.GetDateTime(i++).ToLocalTime();
			long createUserId =		dr.GetInt64(i++);
			// A NULL user name, and likewise a NULL name further down, becomes an empty string.
			// The following i++ advances the index in both cases.
			string createUserName = dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString();
			i++;
			long colDef1Id =		dr.GetInt64(i++);
			long colDef2Id =		dr.GetInt64(i++);
			bool active =			dr.GetSqlBoolean(i++).IsTrue;
			// The eighth column is a flag: true maps to LatestOnly and false maps to
			// AllIterations.
			AssociationTypeEnum assoc =	dr.GetSqlBoolean(i++).IsTrue ? AssociationTypeEnum.LatestOnly : AssociationTypeEnum.AllIterations;
			string name =		dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString();
			i++;

			return new FileAssociationBase(
				idBase, createDate, createUserId, createUserName, colDef1Id, colDef2Id, 
				active, assoc, name);
		}
	}
}
