using System;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Diagnostics;
using System.Xml;
using System.IO;
using System.Runtime.Serialization;
using System.Text;

namespace Connectivity.Core.Exceptions {
	/// <summary>
	/// Exception that carries an enum code and string parameters, keeps both across serialization,
	/// and can render them as a SOAP fault detail.
	/// </summary>
	[Serializable]
	public class EncodableException : ApplicationException {
		private string[] eparams;
		private Enum pcode;
		
		public EncodableException(Enum code) : this(code, new string[]{}) {}
		public EncodableException(Enum code, Exception e) : this(code, new string[]{}, e) {}
		public EncodableException(Enum code, params string[] parms) : base(code.ToString()) { pcode = code; eparams = parms; }
		public EncodableException(Enum code, string[] parms, Exception e) : base(code.ToString(), e) { pcode = code; eparams = parms;}

		/// <summary>
		/// The keys read here must match the ones written in GetObjectData, or deserialization
		/// fails.
		/// </summary>
		public EncodableException(SerializationInfo info, StreamingContext context) : base(info, context) {
			// Restore information.
			pcode = (Enum)info.GetValue("_pcode", typeof(Enum));
			eparams = (string[]) info.GetValue("_eparams", typeof(string[]));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData (info, context);

			// Save information.
			info.AddValue("_pcode", pcode);
			info.AddValue("_eparams", eparams);
		}


		public Enum Code {
			get {
				return pcode;
			}
		}

		public string[] Params {
			get {
				return eparams;
			}
		}


		/// <summary>
		/// Constructs a detail node to be used with a SOAP exception. Call this only within a Http Soap server context (e.g. from .asmx)
		/// </summary>
		/// <param name="traceSwitch">the trace switch</param>
		/// <returns></returns>
		public XmlNode CreateSoapDetailNode(TraceSwitch traceSwitch) {
			XmlDocument doc = new XmlDocument();

			// start by creating the detail node for a soap exception
			XmlNode detailElement = doc.CreateNode(XmlNodeType.Element, SoapException.DetailElementName.Name, SoapException.DetailElementName.Namespace);

			// The detail XML is first written to memory and then parsed back, so that it becomes a
			// node owned by doc and can be appended.
			MemoryStream mstm = new MemoryStream();
			WriteSoapDetailEncodedXml(traceSwitch, mstm);
			// Rewind so the reader starts at the XML that was just written.
			mstm.Seek(0, SeekOrigin.Begin);

			XmlTextReader rdr = new XmlTextReader(mstm);
			
			// move to first element in stream, will point to encoded fault info.
			rdr.MoveToContent();

			XmlNode EncodedFaultInfo = doc.ReadNode(rdr);
			detailElement.AppendChild(EncodedFaultInfo);

			// close the above reader (and stream) now if you care
			rdr.Close();

			return detailElement;
		}


		private void WriteSoapDetailEncodedXml(TraceSwitch traceSwitch, Stream stm) {
			XmlTextWriter wtr = new XmlTextWriter(stm, Encoding.Unicode);

			wtr.WriteStartDocument();
			wtr.WriteStartElement("sl:sldetail");
			wtr.WriteAttributeString("xmlns", "sl", null, "http://faults.example/faultschema");
			WriteSoapDetailEncodedXml(traceSwitch, wtr);
			wtr.WriteEndElement();
			wtr.WriteEndDocument();
			wtr.Flush();
		}



		/// <summary>
		/// Writes the SOAP detail information into the XmlTextWriter 
		/// </summary>
		/// <param name="traceSwitch">The trace switch</param>
		/// <param name="wtr">The XmlTextWriter</param>
		/// <remarks>Subclasses should override this method to include any specific data in addition to this
		/// base-class information </remarks>
		virtual protected void WriteSoapDetailEncodedXml(System.Diagnostics.TraceSwitch traceSwitch, System.Xml.XmlTextWriter wtr) {
			// The code is sent as its integer value, so an enum member whose value is 12 becomes
			// "12". Renumbering enum members changes what clients receive.
			wtr.WriteElementString("sl:errorcode", Convert.ToInt32(pcode).ToString());
			// The current local time in ticks serves as the message id.
			wtr.WriteElementString("sl:mesg-id", DateTime.Now.Ticks.ToString());
			if (eparams != null) {
				for (int i=0; i<eparams.Length; i++) {
					wtr.WriteStartElement("sl:param");
					// Parameter ids are 1-based, so the first entry in Params gets pid "1".
					wtr.WriteAttributeString("sl:pid", (i+1).ToString());
					wtr.WriteString(eparams[i]);
					wtr.WriteEndElement();
				}
			}
			// The stack trace is included unless tracing is switched off.
			if (traceSwitch.Level!=System.Diagnostics.TraceLevel.Off) wtr.WriteElementString("sl:stack", this.StackTrace);
		}

	}
}
