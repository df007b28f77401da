/*
 * Holds a code, a file identifier and a parameter string, set once in the constructor and exposed
 * only through read-only properties.
 */
namespace Connectivity.Document.Util
{
    public class RenameRestriction
    {
        int m_code;
        long m_fileId;
        string m_param;

        /// <summary>
        /// No check is made, so a null param is stored and later returned unchanged.
        /// </summary>
        public RenameRestriction(int code, long fileId, string param)
        {
            m_code = code;
            m_fileId = fileId;
            m_param = param;
        }

        public int Code
        {
            get
            {
                return m_code;
            }
        }

        public long FileID
        {
            get
            {
                return m_fileId;
            }
        }

        public string Param
        {
            get
            {
                return m_param;
            }
        }
    }
}
