using Connectivity.Document.Util;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects 
{
	/// <summary>
	/// Express the web service layer schema object: DocumentRestriction.
	/// </summary>
	[XmlType(TypeName = "DocRestric")]
	public class DocumentRestriction 
	{
		[XmlAttribute(AttributeName = "Code")]
		public DocumentRestrictionCodes m_code;

		[XmlElement(ElementName = "Params")]
		public object[] m_parameters;
		
		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public DocumentRestriction() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="restriction"></param>
		public DocumentRestriction(Connectivity.Document.Util.DocumentRestriction restriction) 
		{
			Set(restriction);
		}

		public void Set(Connectivity.Document.Util.DocumentRestriction srvSideRestric) 
		{
			// Null throws XmlSerializeException. SetArray checks for null before constructing, so
			// it never reaches this throw.
			if (srvSideRestric == null)
				throw new XmlSerializeException(typeof(Connectivity.Document.Util.DocumentRestriction));

			m_code = srvSideRestric.Code;
			m_parameters = srvSideRestric.Parameters;
		}

		/// <summary>
		/// Null or empty input leaves the out array null.
		/// </summary>
		public static void SetArray(out DocumentRestriction[] restricArr, Connectivity.Document.Util.DocumentRestrictions svrRestrics) 
		{
			restricArr = null;
			if (svrRestrics!=null && svrRestrics.Count>0) 
			{
				restricArr = new DocumentRestriction[svrRestrics.Count];
				for (int i=0; i<svrRestrics.Count; i++) 
				{
					// A null server entry becomes an empty DocumentRestriction with a zero-valued
					// Code and no Params, so positions stay aligned with the input.
					if (svrRestrics[i] != null) 
					{
						restricArr[i] = new DocumentRestriction(svrRestrics[i]);
					}
					else 
					{
						restricArr[i] = new DocumentRestriction();
					}
				}
			}
		}
	}
}
