/*
 * Supplies rolling-log settings for email logging, read once from a configuration section when the
 * type is first used, plus a numeric log level.
 */
using System;
using System.Configuration;
using System.Collections;

namespace Connectivity.Core.Exceptions
{
	public class EmailExceptionLogger : RollingLogger
	{
		private const string logsectionName = "connectivity.core/email/logging";
		private static RollingLoggerData m_logData;
		private static int m_loglevel;

		public override RollingLoggerData Initialize()
		{
			return m_logData;
		}

		static EmailExceptionLogger()
		{
			// If the section is absent, m_logData stays null and Initialize returns null; a
			// missing or non-numeric loglevel entry leaves Loglevel at 0.
			IDictionary dict = (IDictionary)System.Configuration.ConfigurationManager.GetSection(logsectionName );

			if(dict != null)
			{
				string basefilename = (string)dict["basefilename"];
				string eventlogsource = (string)dict["eventlogsource"];
				string dateformat = (string)dict["dateformat"];
				string extension = (string)dict["logfileextension"];
	
				m_logData = new RollingLoggerData(basefilename, dateformat, extension, eventlogsource);

				int loglevel;
				if(Int32.TryParse((string)dict["loglevel"],out loglevel))
				{
					m_loglevel = loglevel;
				}
			}
		}

		public static int Loglevel
		{
			get { return m_loglevel; }
		}

	}
}
