/*
 * Builds DeleteRestriction entries from rows and supports the EntityBuilder hooks for hiding an
 * entry's details and for listing the object ids it refers to. Build reads a code, an info string
 * and two optional ids. A null id column becomes 0, which GetObjectIds then treats as absent.
 */
using System;
using System.Data;
using System.Data.SqlTypes;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Document.Objects;
using Connectivity.Document.Services;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
   public class DeleteRestrictionBuilder : EntityBuilder
   {
      public DeleteRestrictionBuilder() { }
      public override object Build(System.Data.Common.DbDataReader dr, ref int i)
      {
         int code = dr.GetInt32(i++);
         string info = dr.GetSqlString(i++).ToString();
         // IsDBNull is checked before reading, so a NULL child id becomes 0 instead of throwing; i
         // is advanced separately because the read is conditional.
         long childId = dr.IsDBNull(i) ? 0 : dr.GetInt64(i);
         i++;
         long parentId = dr.IsDBNull(i) ? 0 : dr.GetInt64(i);
         i++;
         return new DeleteRestriction(code, info, childId, parentId);
      }
      /// <summary>
      /// Replaces the entry at index with one built only from code and the two ids, without passing
      /// on the info text.
      /// </summary>
      public override void MakeCloaked(int index)
      {
         DeleteRestriction restriction = (DeleteRestriction)Array[index];
         Array[index] = new DeleteRestriction(restriction.Code, restriction.ChildObjectId, restriction.ParentObjectId);
      }
      /// <summary>
      /// Returns only the ids greater than zero, child first; for example child 5 and parent 0
      /// gives {5}, and both 0 gives an empty array.
      /// </summary>
      public override long[] GetObjectIds(int index)
      {
         DeleteRestriction restriction = (DeleteRestriction)Array[index];
         long[] ids = new long[0];
         if (restriction.ParentObjectId > 0 && restriction.ChildObjectId > 0)
            ids = new long[2] { restriction.ChildObjectId, restriction.ParentObjectId };
         else if (restriction.ChildObjectId > 0)
            ids = new long[1] { restriction.ChildObjectId };
         else if (restriction.ParentObjectId > 0)
            ids = new long[1] { restriction.ParentObjectId };
         return ids;
      }
   }
}
