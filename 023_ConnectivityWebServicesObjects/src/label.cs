/*
 * Converts a server-side document label into an XML-serializable web-service Label by copying its
 * fields, and turns an ArrayList of server labels into an array of these; each public field is
 * written as a short-named XML attribute.
 */
using System;
using System.Collections;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
	[
	System.Xml.Serialization.XmlTypeAttribute("Label"),
	]
	public class Label
	{
		/// <summary>
		/// XmlSerializer needs a parameterless constructor; SetArray also uses it for null list
		/// entries.
		/// </summary>
		public Label(){}

		public Label(Connectivity.Document.Objects.Label srvSideLabel)
		{
			Set(srvSideLabel);
		}

		public void Set(Connectivity.Document.Objects.Label srvSideLabel)
		{
			// A null source throws instead of leaving the default field values.
			if(srvSideLabel == null)
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.Label));

			m_labelId = srvSideLabel.LabelId;
			m_labelName = srvSideLabel.LabelName;
			m_comment = srvSideLabel.Comment;
			m_createDate = srvSideLabel.CreateDate;
			m_createUserId =  srvSideLabel.CreateUserId;
			m_createUserName =  srvSideLabel.CreateUserName;
			m_numFiles = srvSideLabel.NumFiles;
		}

		public static void SetArray(out Label[] labelArr, ArrayList labelArrList)
		{
			// A null or empty list yields a null array, not an empty one.
			labelArr = null;

			if(labelArrList != null && labelArrList.Count>0)
			{
				labelArr = new Label[labelArrList.Count];
				// Null entries become default Labels, so a three-item list with one null still
				// gives three elements.
				for(int i=0;i<labelArrList.Count;i++)
					if(labelArrList[i] != null)
						labelArr[i] = new Label((Connectivity.Document.Objects.Label)labelArrList[i]);
					else
						labelArr[i] = new Label();
			}
		}

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Id"),
		]
		public long m_labelId = -1;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Name"),
		]
		public string m_labelName;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Comm"),
		]
		public string m_comment;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="CreateDate"),
		]
		public DateTime m_createDate = DateTime.MinValue;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="CreateUserId"),
		]
		public Int64 m_createUserId;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="CreateUserName"),
		]
		public string m_createUserName;

		[
		System.Xml.Serialization.XmlAttributeAttribute(AttributeName="NumFiles"),
		]
		public int m_numFiles;
	}
}
