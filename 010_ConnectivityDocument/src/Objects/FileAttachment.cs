using System;
using Connectivity.Core.Objects;

namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Describes an 'Attachment' association type from this file (From) to another file (To).
	/// </summary>
	[Obsolete("use Connectivity.Core.Objects.Attachment instead")]
	public class FileAttachment : Attachment
	{
		private string m_source = string.Empty;

		public FileAttachment(long associationId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active) 
					: base(associationId, createDate, createUserId, createUserName, fromId, toId, active, true)
		{ }		

		#region public properties

		public string Source
		{
			get { return this.m_source; }
		}
		#endregion
	}
}
