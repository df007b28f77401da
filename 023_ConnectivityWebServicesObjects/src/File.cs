/*
 * Copies a server file record into a web-service object whose public fields XmlSerializer writes
 * as attributes. Set transfers identity, version, checksum, size, checkout and status values, and
 * SetArray converts a list of server files into an array. Defaults on the fields stand for unset
 * values in objects built for deserialization.
 */
using Connectivity.Document.Objects;
using System;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects 
{
	/// <summary>
	/// Express the web service layer schema object: File.
	/// </summary>
	[XmlType(TypeName = "File")]
	public class File 
	{
		/// <summary>
		/// Ids default to -1 and dates to DateTime.MinValue. Those values remain whenever an
		/// attribute is absent or the object comes from the parameterless constructor.
		/// </summary>
		[XmlAttribute(AttributeName = "Id")]
		public long m_id = -1;

		[XmlAttribute(AttributeName = "Name")]
		public string m_name;

		[XmlAttribute(AttributeName = "VerNum")]
		public int m_versionNum;

		[XmlAttribute(AttributeName = "MaxCkInVerNum")]
		public int m_maxCkInVersionNum;

		[XmlAttribute(AttributeName = "MasterId")]
		public long m_masterId = -1;

		[XmlAttribute(AttributeName = "CkInDate")]
		public DateTime m_checkInDate = DateTime.MinValue;

		[XmlAttribute(AttributeName = "Comm")]
		public string m_comment = "";

		[XmlAttribute(AttributeName = "CreateDate")]
		public DateTime m_createDate = DateTime.MinValue;

		[XmlAttribute(AttributeName = "CreateUserId")]
		public long m_createUserId;

		[XmlAttribute(AttributeName = "Cksum")]
		public int m_checkSum;

		[XmlAttribute(AttributeName = "FileSize")]
		public long m_fileSize;

		[XmlAttribute(AttributeName = "CreateUserName")]
		public string m_createUserName;

		[XmlAttribute(AttributeName = "CheckedOut")]
		public bool m_checkedOut;		

		[XmlAttribute(AttributeName = "CkOutFolderId")]
		public long m_checkedOutFolderId = -1;

		[XmlAttribute(AttributeName = "CkOutSpec")]
		public string m_checkedOutSpec="";

		[XmlAttribute(AttributeName = "CkOutMach")]
		public string m_checkedOutMachine = "";

		[XmlAttribute(AttributeName = "CkOutUserId")]
		public long m_checkedOutUserId = -1;

		[XmlAttribute(AttributeName = "FileClass")]
		public FileClassification m_fileClassification;

		[XmlAttribute(AttributeName = "Hidden")]
		public bool m_hidden;

		[XmlAttribute(AttributeName = "Locked")]
		public bool m_locked;

		[XmlAttribute(AttributeName = "Cloaked")]
		public bool m_cloaked;

		[XmlAttribute(AttributeName = "FileStatus")]
		public FileStatus m_fileStatus;

		[XmlAttribute(AttributeName = "IsOnSite")]
		public bool m_isOnSite;

		/// <summary>
		/// Constructor used by XML de-serialization.
		/// </summary>
		public File() 
		{
		}

		/// <summary>
		/// Constructor used when converting from server object to web object.
		/// </summary>
		/// <param name="srvSideFile"></param>
		public File(Connectivity.Document.Objects.File srvSideFile) 
		{
			Set(srvSideFile);
		}

		public void Set(Connectivity.Document.Objects.File srvSideFile) 
		{
			// A null source throws, so only non-null server files reach the field copies below.
			if (srvSideFile == null)
			{
				throw new XmlSerializeException(typeof(Connectivity.Document.Objects.File));
			}

			// Id holds the iteration id and VerNum the iteration number, while MasterId holds the
			// master id shared across iterations.
			m_id = srvSideFile.FileIterationId; 
			m_name = srvSideFile.FileName;
			m_masterId = srvSideFile.FileMasterId; 
			m_versionNum = srvSideFile.IterationNumber;
			m_checkInDate = srvSideFile.CheckinDate;
			m_comment = srvSideFile.Comment;
			m_createDate = srvSideFile.CreateDate; 
			m_createUserId = srvSideFile.CreateUserId;
			m_checkSum = srvSideFile.Checksum;
			m_fileSize = srvSideFile.FileSize; 
			m_createUserName = srvSideFile.CreateUserName;
			m_checkedOut = srvSideFile.CheckedOut; 
			m_checkedOutFolderId = srvSideFile.CheckoutFolderId;
			m_checkedOutSpec = srvSideFile.CheckoutLocalSpec;
			m_checkedOutMachine = srvSideFile.CheckoutMachine;
			m_checkedOutUserId = srvSideFile.CheckoutUserId; 
			m_maxCkInVersionNum = srvSideFile.MaxCkInIterationNumber; 

			// Unlike the BOM converters, these two enums are cast, so the value crosses by its
			// underlying number, not by member name.
			m_fileClassification = (FileClassification)srvSideFile.FileClassification;
			m_hidden = srvSideFile.Hidden;
			m_locked = srvSideFile.Locked;
			m_cloaked = srvSideFile.Cloaked;
			m_fileStatus = (FileStatus)srvSideFile.FileStatus;
			m_isOnSite = srvSideFile.IsOnSite;
		}

		/// <summary>
		/// Null or empty input gives null. Non-null elements must be server File objects, or the
		/// cast throws. A null element becomes an empty File with default fields, so the result has
		/// no null slots.
		/// </summary>
		public static void SetArray(out File[] fileArr, System.Collections.ArrayList fileArrList)
		{
			fileArr = null;
			if (fileArrList != null && fileArrList.Count > 0) 
			{
				fileArr = new File[fileArrList.Count];
				for (int i=0; i<fileArrList.Count; i++)
				{
					if (fileArrList[i]!=null)
						fileArr[i] = new File((Connectivity.Document.Objects.File)fileArrList[i]);
					else
						fileArr[i] = new File();
				}
			}
		}
	}
}
