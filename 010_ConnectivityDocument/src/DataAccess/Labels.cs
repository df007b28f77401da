using System;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Collections;
using Connectivity.Core;
using Connectivity.Core.DataAccess;
using Connectivity.Document;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Static wrappers over the label stored procedures; each call builds a Director with one
	/// LabelBuilder for the single result set.
	/// </summary>
	public class Labels
	{
		private const string GET_LABELS_SP = "GetLabels";
		private const string GET_LABEL_BY_ID_SP = "GetLabelById";
		private const string GET_LABEL_BY_NAME_SP = "GetLabelByName";
		private const string ADD_LABEL_SP = "LabelFolderContentsAndLatestChildren";
		private const string DELETE_LABEL_SP = "DeleteLabel";
		private const string UPDATE_LABEL_SP = "UpdateLabel";

		public Labels()
		{
		}

		public static ArrayList GetLabels()
		{
			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Director dir = new Director(GET_LABELS_SP, (object[])null);
			Builder b_files = new LabelBuilder();

			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			// Execute
			dir.Execute();

			// An empty result returns null, not an empty list, so callers must check for null.
			if(b_files.Array.Count == 0)
				return null;
			else
				return b_files.Array;
		}

		public static Label GetLabelById(long labelId)
		{
			Director dir = new Director(GET_LABEL_BY_ID_SP,labelId);

			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Builder b_files = new LabelBuilder();
 			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			dir.Execute();

			// Only the first row is returned; any further rows are ignored.
			if(b_files.Array.Count == 0)
				return null;
			else
				return (Label)b_files.Array[0];
		}

		public static Label GetLabelByName(string labelName)
		{
			Director dir = new Director(GET_LABEL_BY_NAME_SP,labelName);

			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Builder b_files = new LabelBuilder();
			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			dir.Execute();

			if(b_files.Array.Count == 0)
				return null;
			else
				return (Label)b_files.Array[0];
		}

		/// <summary>
		/// Creates a label over a folder's contents and latest children and returns the new label,
		/// or null if the procedure returns no row.
		/// </summary>
		public static Label CreateLabelFromFolder(long folderId, string labelName, string comment, long createUserId)
		{
			Director dir = new Director(ADD_LABEL_SP,folderId,labelName,comment, createUserId);

			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Builder b_files = new LabelBuilder();
			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			dir.Execute();

			if(b_files.Array.Count == 0)
				return null;
			else
				return (Label)b_files.Array[0];
		}

		public static void DeleteLabel(long labelId)
		{
			// Any rows the procedure returns are read into the builder and then discarded.
			Director dir = new Director(DELETE_LABEL_SP,labelId);

			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Builder b_files = new LabelBuilder();
			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			dir.Execute();
		}

		/// <summary>
		/// Returns the updated label, or null when no row comes back.
		/// </summary>
		public static Label UpdateLabel(long labelId, string labelName, string comment)
		{
			Director dir = new Director(UPDATE_LABEL_SP,labelId, labelName, comment);

			// Generate the result sets we expect from the stored procedure call
			// Plan, results
			Builder b_files = new LabelBuilder();
			// Add the builders to the director
			dir.AddResultSetBuilder(b_files);

			dir.Execute();

			if(b_files.Array.Count == 0)
				return null;
			else
				return (Label)b_files.Array[0];
		}
}
}
