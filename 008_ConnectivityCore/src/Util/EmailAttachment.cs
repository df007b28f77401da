using System;
using System.IO;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// Attachment class
	/// </summary>
	public class EmailAttachment
	{
		private Stream		m_stream = null;
		/// <summary>
		/// Filename and media type start as empty strings, so an unset value reads as empty rather
		/// than null.
		/// </summary>
		private string		m_filename = String.Empty;
		private string		m_mediaType = String.Empty;

		/// <summary>
		/// constructor
		/// </summary>
		public EmailAttachment(Stream stream, string filename)
		{
			// The stream is stored as given; this class never reads, rewinds or closes it.
			m_stream = stream;
			m_filename = filename;

		}

		/// <summary>
		/// constructor
		/// </summary>
		public EmailAttachment(Stream stream, string filename, string mediatype)
		{
			m_stream = stream;
			m_filename = filename;
			m_mediaType = mediatype;
		}

		/// <summary>
		/// get the filename
		/// </summary>
		public string Filename
		{
			get
			{
				return m_filename;
			}
		}

		/// <summary>
		/// get the stream
		/// </summary>
		public Stream Stream
		{
			get
			{
				return m_stream;
			}
		}

		/// <summary>
		/// get the media type
		/// </summary>
		public string MediaType
		{
			get
			{
				return m_mediaType;
			}
		}
	}
}
