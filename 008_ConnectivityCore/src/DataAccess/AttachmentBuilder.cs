using System;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The AttachmentBuilder class provides the ability to instantiate an attachment based on the attributes
	/// provided and retrieved from the database.
	/// </summary>    
    public class AttachmentBuilder : Builder
    {
        public AttachmentBuilder()
			: base()
        {
        }

        /// <summary>
		/// Builds the attachment from the data reader passed - no type checking is done
		/// </summary>
		/// <param name="dr">SqlDataReader</param>
		/// <param name="i">Index</param>
		/// <returns></returns>
		public override object Build(DbDataReader dr, ref int i)
		{
			// Consumes eight columns from i in a fixed order. The date is converted to local time,
			// so the stored value is taken as UTC or unspecified.
			long attachmentid = dr.GetInt64(i++);

            DateTime attachmentdate = dr.GetDateTime(i++).ToLocalTime();

            long userid = dr.GetInt64(i++);

            string systemid = dr.GetSqlString(i++).ToString();
            long siteid = dr.GetInt64(i++);
            long vaultid = dr.GetInt64(i++);

            bool includeACL = dr.GetSqlBoolean(i++).IsTrue;

            // local attachments show up as data rows below the attachment - but only on the local site - the other sites do not need to know 
            // this is non-standard normalized, but it keeps the system really lean
            bool islocal = (dr.GetInt32(i++) == 0) ? false : true;

            return new Attachment(attachmentid, attachmentdate, userid, systemid, siteid, vaultid, includeACL, islocal);
		}
	}
}
