/*
 * Builds File objects from rows of 24 consecutive columns and lets callers cloak entries already
 * built. Build replaces NULLs with sentinel values and calls the File constructor that takes raw
 * long/int classification and status codes plus an on-site flag. GetObjectIds and MakeCloaked work
 * by index on the inherited Array that holds the built objects. Column order here must match both
 * the result set and the constructor's parameter order; check-in date is read before checksum but
 * passed after modDate.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core;
using Connectivity.Core.DataAccess;
using Connectivity.Document;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	public class FileBuilder  : EntityBuilder
	{
		public FileBuilder() {}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long fileIterationId =		dr.GetInt64(i++);
			// A NULL date becomes DateTime.MinValue and is returned unconverted; a non-NULL date
			// goes through ToLocalTime.
			DateTime createDate =		dr.IsDBNull(i)? DateTime.MinValue : dr.GetDateTime(i).ToLocalTime(); i++;
			long createUserId =		dr.GetInt64(i++);
			string createUserName =		dr.GetSqlString(i).ToString(); i++;
			bool active =			dr.GetSqlBoolean(i++).IsTrue;
			long fileMasterId =		dr.GetInt64(i++);
			int iterationNumber =		dr.GetInt32(i++);
			string comment =			dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			string fileName =			dr.GetSqlString(i).ToString(); i++;
			DateTime checkinDate =		dr.IsDBNull(i)	? DateTime.MinValue : dr.GetDateTime(i).ToLocalTime(); i++;
			int checksum =				dr.GetInt32(i++);
			long fileSize =				dr.GetInt64(i++);
			DateTime modDate =			dr.IsDBNull(i)	? DateTime.MinValue : dr.GetDateTime(i).ToLocalTime(); i++;
			bool checkedOut =			dr.GetSqlBoolean(i++).IsTrue;
			// A NULL checkout folder becomes -1, and so does a NULL checkout user a few columns
			// later.
			long checkoutFolderId =		dr.IsDBNull(i) ? -1 : dr.GetInt64(i);i++;
			string checkoutLocalSpec =	dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			string checkoutMachine =	dr.IsDBNull(i)	? string.Empty : dr.GetSqlString(i).ToString(); i++;
			long checkoutUserId =		dr.IsDBNull(i)	? -1 : dr.GetInt64(i);i++;
			int maxCkInIterationNumber =	dr.GetInt32(i++);
			// A NULL classification becomes 0 and NULL hidden or locked flags become false. The
			// File constructor casts the raw long and int codes to FileClassification and
			// FileStatus.
			long fileClass =			dr.IsDBNull(i)	? 0 : dr.GetInt64(i); i++;
			bool hidden =				dr.IsDBNull(i)	? false : dr.GetBoolean(i); i++;
			bool locked =				dr.IsDBNull(i)	? false : dr.GetBoolean(i); i++;
			int fileStatus =			dr.GetInt32(i++);
			// Only whether this last column is NULL matters: any non-NULL value marks the
			// iteration as on site. The i++ inside IsDBNull still moves the index past it.
			bool isOnSite =					dr.IsDBNull(i++) ? false : true;

			return new Connectivity.Document.Objects.File(fileIterationId, createDate, createUserId, 
							createUserName, active, fileMasterId, iterationNumber, comment, fileName, 
							checksum, fileSize, modDate, checkinDate, checkedOut, checkoutFolderId,
							checkoutLocalSpec, checkoutMachine, checkoutUserId, maxCkInIterationNumber, fileClass, hidden, locked, 
							fileStatus,isOnSite);
		}

		/// <summary>
		/// Returns two ids for the entry at index, the iteration id first and then the master id.
		/// </summary>
		public override long[] GetObjectIds(int index)
		{
			File file = (File) this.Array[index];
			return new long[] { file.IterationId, file.MasterId };
		}

		/// <summary>
		/// Replaces the stored entry with a File built from only its iteration and master ids. That
		/// constructor fills everything else with placeholders and sets Cloaked to true.
		/// </summary>
		public override void MakeCloaked(int index)
		{
			File file = (File) this.Array[index];
			this.Array[index] = new File(file.FileIterationId, file.FileMasterId);
		}

	}
}
