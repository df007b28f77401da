/*
 * Holds a database name plus an optional flag and detail text; the one-argument constructor leaves
 * Flag false and Detail null.
 */
namespace Connectivity.Core.DataAccess
{
    public class ChangeState
    {
        public bool Flag;
        public string Detail;
        public string Database;

        public ChangeState(string database)
        {
            this.Database = database;
        }

        public ChangeState(string database, bool flag, string detail)
        {
            Flag = flag;
            Detail = detail;
            this.Database = database;
        }
    }
}
