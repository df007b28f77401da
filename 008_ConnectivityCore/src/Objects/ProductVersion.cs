using System;
namespace Connectivity.Core.Objects
{
    /// <summary>
    /// version is represented by a major, minor, build number and patch point release.
    /// this version object facilitates easier comparisons and comparison logic.
    /// </summary>
    [Serializable]
    public class ProductVersion
    {
        #region MEMBERS
        private long m_major;
        private long m_minor;
        private long m_buildNumber;
        private long m_pointRelease;

        /// <summary>
        /// Splits on dots and parses up to four parts, e.g. "3.1.200" gives 3, 1, 200, 0; extra
        /// parts are ignored, null or empty input leaves every part zero, and a non-numeric part
        /// makes Int64.Parse throw.
        /// </summary>
        public ProductVersion(string productVersionStr)
        {
            if (productVersionStr == null || productVersionStr.Length == 0)
                return;

            string[] verbits = productVersionStr.Split(new char[]{'.'});

            for (int i = 0; i < verbits.Length; i++)
            {
                if (i == 0)
                    m_major = Int64.Parse(verbits[i]);
                else if (i == 1)
                    m_minor = Int64.Parse(verbits[i]);
                else if (i == 2)
                    m_buildNumber = Int64.Parse(verbits[i]);
                else if (i == 3)
                    m_pointRelease = Int64.Parse(verbits[i]);
            }
        }

        public short Compare(ProductVersion compareBldNumber)
        {
            short result = 0;

            result = CompareNumbers(m_major, compareBldNumber.m_major);

            if (result == 0)
                result = CompareNumbers(m_minor, compareBldNumber.m_minor);

            if (result == 0)
                result = CompareNumbers(m_buildNumber, compareBldNumber.m_buildNumber);

            if (result == 0)
                result = CompareNumbers(m_pointRelease, compareBldNumber.m_pointRelease);

            return result;
        }

        protected short CompareNumbers(Int64 num1, Int64 num2)
        {
            short result = 0;

            if (num1 > num2)
                result = 1;
            else if (num1 < num2)
                result = -1;

            return result;
        }

        public override string ToString()
        {
            return String.Format("{0}.{1}.{2}.{3}", m_major, m_minor,
                m_buildNumber, m_pointRelease);
        }
        #endregion
    }
}
