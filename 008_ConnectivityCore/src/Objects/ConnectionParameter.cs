/*
 * Holds an execution timeout as a string of whole seconds and converts it to a TimeSpan when
 * asked.
 */
using System;

namespace Connectivity.Core.Objects
{
	public class ConnectionParameter
	{
        string m_executionTimeoutSecs;

		public ConnectionParameter()
		{
            m_executionTimeoutSecs = string.Empty;

        }

        public ConnectionParameter(string timeoutSecs)
        {
            m_executionTimeoutSecs = timeoutSecs;
        }

        public ConnectionParameter(TimeSpan timeoutSpan)
        {
            // Fractional seconds are dropped, since GetExecutionTimeoutSpan parses whole seconds only.
            m_executionTimeoutSecs = ((int)timeoutSpan.TotalSeconds).ToString();
        }
	            
        /// <summary>
        /// Timeout for validation in seconds
        /// </summary>
        public string ExecutionTimeout
        {
            get { return m_executionTimeoutSecs; }
            set { m_executionTimeoutSecs = value; }
        }

        public TimeSpan GetExecutionTimeoutSpan()
        {
            // Int32.Parse throws on an empty or non-numeric value, so an instance made with the
            // parameterless constructor needs ExecutionTimeout set before this call; for example
            // "30" gives 00:00:30.
            return new TimeSpan(0, 0, Int32.Parse(m_executionTimeoutSecs));
        }
	}
}
