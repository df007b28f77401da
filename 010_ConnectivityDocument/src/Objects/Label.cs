/*
 * Represents a label entity with a name, a comment and a file count, plus static checks for a
 * proposed label name.
 */
using System;
using Connectivity.Core.Objects;

namespace Connectivity.Document.Objects
{
	public class Label : Entity
	{
		private string m_labelName;
		private string m_comment;
		private int m_numFiles;

		/// <summary>
		/// Placeholder with id and user id -1, the minimum date and inactive; name, comment and
		/// count stay unset.
		/// </summary>
		public Label() : base(-1, DateTime.MinValue, -1, null, false)
		{
		}

		public Label(long labelId, DateTime createDate, long createUserId, string createUserName, bool active, string labelName, string comment, int numFiles) : base(labelId, createDate, createUserId, createUserName, active)
		{
			m_labelName = labelName;
			m_comment = comment;
			m_numFiles = numFiles;
		}

		public long LabelId
		{ 
			get { return base.EntityId; }
		}

		public string LabelName
		{
			get { return m_labelName; }
		}

		public string Comment
		{
			get { return m_comment; }
		}

		public int NumFiles
		{
			get { return m_numFiles; }
		}

		public static bool IsValidName(string labelName)
		{
			string INVALIDFILECHARS = @"\/:*?""<>|";
			// Rejects a name containing any of these characters, for example "Rev:A"; a null name
			// throws, so check IsValidNameLength first.
			if(labelName.IndexOfAny(INVALIDFILECHARS.ToCharArray()) >= 0)
			{
				return false;
			}
			return true;
		}

		public static bool IsValidNameLength(string labelName)
		{
			// Accepts lengths from 1 through 256 inclusive.
			if(labelName == null || labelName.Length == 0 || labelName.Length > 256)
			{		
				return false;
			}
			return true;
		}
	}
}
