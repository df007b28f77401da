using System;
using System.Diagnostics;
using System.IO;

namespace Connectivity.Core.Exceptions
{
	/// <summary>
	/// Where a rolling log writes: the base file name (path and prefix), the date format that
	/// names each day's file, the file extension and the event log source.
	/// </summary>
	public class RollingLoggerData
	{
		private string m_baseFileName;
		private string m_dateFormat;
		private string m_extension;
		private string m_eventLogSource;

		public RollingLoggerData(string baseFileName, string dateFormat, string extension, string eventLogSource)
		{
			m_baseFileName = baseFileName;
			m_dateFormat = dateFormat;
			m_extension = extension;
			m_eventLogSource = eventLogSource;
		}

		public string BaseFileName { get { return m_baseFileName; } }
		public string DateFormat { get { return m_dateFormat; } }
		public string Extension { get { return m_extension; } }
		public string EventLogSource { get { return m_eventLogSource; } }

		/// <summary>
		/// The file for the given day: base name + date (in DateFormat) + extension.
		/// </summary>
		public string GetFileName(DateTime date)
		{
			string datePart = (m_dateFormat == null || m_dateFormat.Length == 0) ? string.Empty : date.ToString(m_dateFormat);
			string extension = m_extension == null ? string.Empty : m_extension;
			if (extension.Length > 0 && !extension.StartsWith("."))
				extension = "." + extension;
			return (m_baseFileName == null ? string.Empty : m_baseFileName) + datePart + extension;
		}
	}

	/// <summary>
	/// A trace listener that writes to one file per day; the subclass says where (Initialize).
	/// Without log data (no configuration) nothing is written.
	/// </summary>
	public abstract class RollingLogger : TraceListener
	{
		private RollingLoggerData m_data;
		private bool m_initialized;
		private readonly object m_lock = new object();

		public abstract RollingLoggerData Initialize();

		private RollingLoggerData Data
		{
			get
			{
				if (!m_initialized)
				{
					m_data = Initialize();
					m_initialized = true;
				}
				return m_data;
			}
		}

		public override void Write(string message)
		{
			Append(message, false);
		}

		public override void WriteLine(string message)
		{
			Append(message, true);
		}

		private void Append(string message, bool newLine)
		{
			RollingLoggerData data = Data;
			if (data == null || data.BaseFileName == null || data.BaseFileName.Length == 0)
				return;
			lock (m_lock)
			{
				string fileName = data.GetFileName(DateTime.Now);
				string folder = Path.GetDirectoryName(Path.GetFullPath(fileName));
				if (!Directory.Exists(folder))
					Directory.CreateDirectory(folder);
				using (StreamWriter writer = new StreamWriter(fileName, true))
				{
					if (newLine)
						writer.WriteLine(message);
					else
						writer.Write(message);
				}
			}
		}

		public override void Flush()
		{
			// every write goes straight to its file
		}
	}
}
