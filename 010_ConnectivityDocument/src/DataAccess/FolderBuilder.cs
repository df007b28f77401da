/*
 * Builds Folder objects from eleven consecutive columns and lets callers fully or partly hide
 * entries already built in the inherited Array. MakeCloaked swaps an entry for a Folder that holds
 * only the id. MakeSemiCloaked instead edits the existing object and clears only its FullName.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	public class FolderBuilder : EntityBuilder, ISemiCloakedBuilder, ICloakedBuilder
	{
		public FolderBuilder()
		{
		}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long folderId =		dr.GetInt64(i++);
			string name =		dr.GetSqlString(i++).ToString();
			string fullName =	dr.GetSqlString(i++).ToString();
			// A NULL parent folder id becomes -1.
			long parentFolderId =	dr.IsDBNull(i) ? -1 : dr.GetInt64(i);
			i++;
			DateTime createDate =	dr.GetDateTime(i++).ToLocalTime();
			long createUserId =	dr.GetInt64(i++);
			bool active =		dr.GetSqlBoolean(i++).IsTrue;
			bool shared =		dr.GetSqlBoolean(i++).IsTrue;
			string createUserName =	dr.GetSqlString(i++).ToString();
			int staleMinutes =	dr.GetInt32(i++);
			// Unlike the NULL text handling in the other builders here, a NULL lookup-id column
			// stays null rather than becoming an empty string.
			string lookupIds =	dr.IsDBNull(i) ? null : dr.GetSqlString(i).ToString();
			i++;

			Folder folder = new Folder(folderId, createDate,
				createUserId, createUserName, active, name,
				shared, lookupIds, fullName, parentFolderId, staleMinutes);
			return folder;
		}

		/// <summary>
		/// Returns a one-element array holding only the folder id.
		/// </summary>
		public override long[] GetObjectIds(int index)
		{
			Folder folder = (Folder) (this.Array[index]);
			return new long[] { folder.FolderId };
		}

		public override void MakeCloaked(int index)
		{
			Folder folder = (Folder) this.Array[index];
			this.Array[index] = new Folder(folder.FolderId);
		}

		public void MakeSemiCloaked(int index)
		{
			Folder folder = (Folder) this.Array[index];
			// This changes the object in place, so any other reference to the same Folder also
			// sees FullName as null.
			folder.FullName = null;
		}

	}
}
