using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The SearchItemBuilder provides the ability to instantiate objects of the SearchItem class based on the
	/// entity id retrieved from the database.
	/// </summary>
	public class SearchItemBuilder : Builder
	{
		#region METHODS
		
        /// <summary>
        /// Builds a search item from the entity id in the first column of the data reader
        /// </summary>
        /// <param name="dr"></param>
        /// <param name="i"></param>
        /// <returns></returns>
        public override object Build(DbDataReader dr, ref int i)
		{
            // Always reads column 0 and leaves the index unchanged, so this builder only suits
            // rows where the entity id comes first.
            long EntityID = dr.GetInt64(0);

            return new SearchItem(EntityID);
		}

		#endregion
	}
}
