/*
 * Reads the "connectivity.core/logging" configuration section and packs its file name, date
 * format, extension and event log source into the RollingLoggerData the rolling logger uses.
 */
using System.Configuration;
using System.Collections;

namespace Connectivity.Core.Exceptions
{
	public class RollingLogListener : RollingLogger
	{
		override public RollingLoggerData Initialize()
		{
			RollingLoggerData _loggerData = null;

			IDictionary configSection = (IDictionary)ConfigurationManager.GetSection(@"connectivity.core/logging");
			// If the section is absent, null is returned; keys missing from a present section give
			// null fields.
			if (configSection != null)
			{
				string baseFileName			= (string)configSection["basefilename"];
				string eventLogSourceName	= (string)configSection["eventlogsource"];
				string logFileDateFormat	= (string)configSection["dateformat"];
				string logFileExtension		= (string)configSection["logfileextension"];

				_loggerData = new RollingLoggerData(baseFileName, 
													logFileDateFormat, 
													logFileExtension,
													eventLogSourceName);

			}

			return _loggerData;
		}
	}
}
