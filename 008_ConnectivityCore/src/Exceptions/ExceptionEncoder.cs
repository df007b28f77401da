using System;
using System.Diagnostics;
using System.Reflection;
using System.Resources;
using System.Text;
using System.Xml;
using System.Web;
using System.Web.Services.Protocols;

namespace Connectivity.Core.Exceptions
{
	/// <summary>
	/// This class provides the facilities for encoding and rending
	/// various parts of a specially encoded .NET exception and translating into
	/// more usable forms such as: trace messages, web services exceptions,
	/// embedded XML structures, etc.
	/// </summary>
	public class ExceptionEncoder
	{
        string code;
		string mid;
		string pfmt;
		Exception thrown;
		
		//static stuff	
		static string tracefmt = null;
		static ResourceManager rm = null;
		static TraceSwitch eswitch;
		static TraceSwitch sswitch;

		/// <summary>
		/// This is the constructor for the class. It takes a specially encoded
		/// .NET exception.
		/// </summary>
		/// <param name="e">A specially encoded .NET exception.</param>
		public ExceptionEncoder(Exception e)
		{
			thrown = e;
			EncodableException ee = e as EncodableException;
			System.Enum code = (ee == null) ? (System.Enum) SysErrCodes.UnspecifiedSystemException
				: ee.Code;

			if(eswitch == null)
			 eswitch = new TraceSwitch( "ErrorCodeSwitch","control tracing of error coding");
			if(sswitch == null)
				sswitch = new TraceSwitch("ClientStackSwitch","send exception stacks to clients");

			if (rm == null)
			{

				rm = new ResourceManager("Connectivity.Core.Exceptions.ExceptionResources",
					typeof(ExceptionEncoder).Assembly);

				tracefmt = rm.GetString("tracefmt");
			}

			this.code = GetCodeForEnum(code);
			this.pfmt = GetMsgFmtForEnum(code);
			this.mid = Convert.ToString(DateTime.Now.Ticks);
		}

		/// <summary>
		/// This utility method creates a symbolic string from an enumeration.
		/// It's a combination of the type name of the enum type and the name of the
		/// enum value. The dot '.' is used to connect the two parts.
		/// </summary>
		/// <param name="e">The System.Enum object to be symbolically rendered.</param>
		/// <returns>The symbolic string rendering the provided enum.</returns>
		public string GetNameForEnum(System.Enum e)
		{
			return e.GetType().FullName + "." +e.ToString();
		}

		/// <summary>
		/// Gets a user-facing code for the provided System.Enum object. This method
		/// will only succeed for user-facing enumeration (CoreErrCodes, LibraryErrCodes,
		/// or SecurityErrCodes) after the ExceptionResources resource file is populated.
		/// </summary>
		/// <param name="e">The user-facing System.Enum object to be rendered.</param>
		/// <returns>The user-facing code for the provided System.Enum object.</returns>
		public string GetCodeForEnum(System.Enum e)
		{
			string r = null;
			if (rm != null)
				r = rm.GetString(GetNameForEnum(e) + "-code");
			if (r == null)
				return Convert.ToInt32(e).ToString();
			else
				return r;
		}

		/// <summary>
		/// Generates a new trace message for a user-facing exception.
		/// This method will only succeed for user-facing enumeration (CoreErrCodes,
		/// LibraryErrCodes, or SecurityErrCodes) after the ExceptionResources resource file
		/// is populated.
		/// </summary>
		/// <param name="e">The user-facing enumeration for which to generate a message format string.</param>
		/// <returns>A new trace message.</returns>
		public string GetMsgFmtForEnum(System.Enum e)
		{
			string r = null;
			string s = GetNameForEnum(e);
			string x = ", {0} ";
			if (rm != null) 
				r = rm.GetString(s + "-fmt");
			if (r == null)
			{
				StringBuilder z = new StringBuilder();
				z.AppendFormat(x,s.Replace("{","{{").Replace("}","}}"));
				string[] p = GetParams(null);
				if (p != null)
				{
					int c = p.Length;
					for (int i = 0; i<c; i++)
						z.AppendFormat(x,(p[i] ?? "").Replace("{","{{").Replace("}","}}"));
				}
				return z.ToString();
			}
			else
				return r;
		}

		/// <summary>
		/// Gets the trace message for the exception encoded by this instance.
		/// </summary>
		/// <returns>the trace message for the exception encoded by this instance</returns>
		public string GetTraceMessage()
		{
			try
			{
				StringBuilder sb = new StringBuilder();
				sb.AppendFormat(tracefmt, code, mid);
				sb.AppendFormat(pfmt, GetParams(this.thrown.Message));
				return sb.ToString();
			}
			catch (ArgumentNullException)
			{
				return "Failed to retrieve trace message";
			}
		}

		/// <summary>
		/// Returns the list of params to be used for rendering. If there is no 
		/// encodable exception and a deflt value is provided then the deflt is 
		/// returned. If there is no encodable exception and no exception, then null
		/// is returned.
		/// </summary>
		/// <param name="deflt">The value to use if an encodable exception is not
		/// defined and a deflt string is provided.</param>
		/// <returns>The list of params to for use in rendering.</returns>
		public string[] GetParams(string deflt)
		{
			string[] d = new string[] {deflt};
			EncodableException ee  = thrown as EncodableException;
			if (ee != null)
				return ee.Params;
			else
				if (deflt != null)
				return d;
			return null;
		}

		/// <summary>
		/// Generates a trace or console-based message from the exception encoded by this
		/// instance.
		/// </summary>
		public void DoTrace()
		{
			if (eswitch.TraceVerbose)
			{
                System.Diagnostics.Trace.Write(GetTraceMessage());
                if (thrown.InnerException != null)
                    System.Diagnostics.Trace.WriteLine(thrown.InnerException.ToString());
                else
                    System.Diagnostics.Trace.WriteLine(thrown.ToString());
			}
			else if (eswitch.TraceInfo)
			{
				if (thrown.InnerException != null)
				{
					System.Diagnostics.Trace.Write(GetTraceMessage());
					System.Diagnostics.Trace.WriteLine(thrown.InnerException.Message);
				}
				else
				{
					System.Diagnostics.Trace.WriteLine(GetTraceMessage());
				}
			}
			else if (eswitch.TraceError)
			{
				System.Diagnostics.Trace.WriteLine(GetTraceMessage());
			}
		}

		/// <summary>
		/// Tries to cast the encoded exception to an EncodableException and returns
		/// the SoapDetailNode. Returns null if an encodable exception is not available.
		/// </summary>
		/// <returns>The XmlNode instance that embodies the Soap encoded details for the thrown
		/// exception.</returns>
		public XmlNode GetXml()
		{
			XmlNode n = null;
			EncodableException ee = thrown as EncodableException;
			if (ee != null)
				n = ee.CreateSoapDetailNode(sswitch);

			return n;
		}

		/// <summary>
		/// Converts the encoded exception into a new SoapException that can be thrown
		/// as a Web Services exception.
		/// </summary>
		/// <param name="ctx">The current HTTP context.</param>
		/// <returns>A new SoapException.</returns>
		public SoapException ToSoapException(HttpContext ctx)
		{
			return ToSoapException(ctx.Request.Url.AbsoluteUri, false);
		}

		/// <summary>
		/// Converts the encoded exception into a new SoapException that can be thrown
		/// as a Web Services exception and allows the specification of whether the SoapException
		/// will contain an InnerException or not.
		/// </summary>
		/// <param name="ctx">The current HTTP context.</param>
		/// <param name="setInnerException">Whether or not the new SoapException should
		/// contain an InnerException.</param>
		/// <returns>A new SoapException.</returns>
		public SoapException ToSoapException(HttpContext ctx, bool setInnerException)
		{
			return ToSoapException(ctx.Request.Url.AbsoluteUri, setInnerException);
		}

		/// <summary>
		/// Converts the encoded exception into a new SoapException that can be thrown
		/// as a Web Services exception and allows the specification of whether the SoapException
		/// will contain an InnerException or not.
		/// </summary>
		/// <param name="uri">The URI at which the exception occured.</param>
		/// <param name="setInnerException">Whether or not the new SoapException should
		/// contain an InnerException.</param>
		/// <returns>A new SoapException.</returns>
		public SoapException ToSoapException(string uri, bool setInnerException)
		{
			DoTrace();
			SoapException se;
			if (setInnerException)
				se = new SoapException(this.code,
					SoapException.ServerFaultCode,
					uri,
					GetXml(),
					thrown);
			else
				se = new SoapException(this.code,
					SoapException.ServerFaultCode,
					uri,
					GetXml());

			return se;
		}
	}
}
