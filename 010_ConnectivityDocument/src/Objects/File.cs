/*
 * Extends FileIteration with checkout, classification, hidden, locked, cloaked and status state
 * for one file iteration. The four full constructors differ only in whether they forward an
 * on-site flag to the base and whether classification and status arrive as enums or as raw
 * long/int codes that are cast. A fifth constructor builds a cloaked File that keeps only the
 * iteration and master ids and puts ObjectResources.CloakedString in the text fields. A copy
 * constructor reproduces an existing File with a new on-site flag. All state is set in
 * constructors and exposed through get-only properties.
 */
using System;
using System.Data.Common;
using Connectivity.Core;
using Connectivity.Document;
using Connectivity.Document.Util;
using Connectivity.Document.DataAccess.Builders;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class File : FileIteration
	{
		private bool m_checkedOut;
		/// <summary>
		/// FileBuilder stores -1 here when the checkout folder column is NULL; the cloaked
		/// constructor stores 0.
		/// </summary>
		private long m_checkoutFolderId;
		private string m_checkoutLocalSpec;
		private string m_checkoutMachine;
		/// <summary>
		/// -1 when no checkout user is known; the cloaked constructor also uses -1.
		/// </summary>
		private long m_checkoutUserId = -1;
		private int m_maxCkInIterationNumber;
		private FileClassification m_fileClassification;
		private bool m_hidden;
		private bool m_locked;
		/// <summary>
		/// True only for instances made by the ids-only constructor. Every other constructor, the
		/// copy constructor included, leaves it false.
		/// </summary>
		private bool m_cloaked = false;
		private FileStatus m_fileStatus;


		/// <summary>
		/// Enum-typed constructor that passes isOnSite through to the base constructor.
		/// </summary>
		public File(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active,
							long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize,
							DateTime modDate, DateTime checkinDate, bool checkedOut, long checkoutFolderId,
							string checkoutLocalSpec, string checkoutMachine, long checkoutUserId, int maxCkInIterationNumber,
							FileClassification fileClass, bool hidden, bool locked, FileStatus fileStatus, bool isOnSite)
		:
			base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, 
				fileName, checksum, fileSize, modDate, checkinDate, isOnSite)
		{
			m_checkedOut = checkedOut;
			m_checkoutFolderId = checkoutFolderId;
			m_checkoutLocalSpec = checkoutLocalSpec;
			m_checkoutMachine = checkoutMachine;
			m_checkoutUserId = checkoutUserId;
			m_maxCkInIterationNumber = maxCkInIterationNumber;
			m_fileClassification = fileClass;
			m_hidden = hidden;
			m_locked = locked;
			m_fileStatus = fileStatus;
		}

		/// <summary>
		/// Same as the previous constructor, but it calls the base constructor that takes no
		/// on-site argument.
		/// </summary>
		public File(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active,
			long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize,
			DateTime modDate, DateTime checkinDate, bool checkedOut, long checkoutFolderId,
			string checkoutLocalSpec, string checkoutMachine, long checkoutUserId, int maxCkInIterationNumber,
			FileClassification fileClass, bool hidden, bool locked, FileStatus fileStatus)
			:
			base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, 
			fileName, checksum, fileSize, modDate, checkinDate)
		{
			m_checkedOut = checkedOut;
			m_checkoutFolderId = checkoutFolderId;
			m_checkoutLocalSpec = checkoutLocalSpec;
			m_checkoutMachine = checkoutMachine;
			m_checkoutUserId = checkoutUserId;
			m_maxCkInIterationNumber = maxCkInIterationNumber;
			m_fileClassification = fileClass;
			m_hidden = hidden;
			m_locked = locked;
			m_fileStatus = fileStatus;
		}

		/// <summary>
		/// Raw-code variant: fileClass and fileStatus are cast to the enums with no range check, so
		/// an unknown code becomes an unnamed enum value.
		/// </summary>
		public File(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active,
			long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize,
			DateTime modDate, DateTime checkinDate, bool checkedOut, long checkoutFolderId,
			string checkoutLocalSpec, string checkoutMachine, long checkoutUserId, int maxCkInIterationNumber,
			long fileClass, bool hidden, bool locked, int fileStatus)
			:
			base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, 
			fileName, checksum, fileSize, modDate, checkinDate)
		{
			m_checkedOut = checkedOut;
			m_checkoutFolderId = checkoutFolderId;
			m_checkoutLocalSpec = checkoutLocalSpec;
			m_checkoutMachine = checkoutMachine;
			m_checkoutUserId = checkoutUserId;
			m_maxCkInIterationNumber = maxCkInIterationNumber;
			m_fileClassification = (FileClassification) fileClass;
			m_hidden = hidden;
			m_locked = locked;
			m_fileStatus = (FileStatus) fileStatus;
		}

		/// <summary>
		/// Raw-code variant that also forwards isOnSite. FileBuilder.Build calls this one and
		/// passes 0 as fileClass when that column is NULL.
		/// </summary>
		public File(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active,
							long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize,
							DateTime modDate, DateTime checkinDate, bool checkedOut, long checkoutFolderId,
							string checkoutLocalSpec, string checkoutMachine, long checkoutUserId, int maxCkInIterationNumber,
							long fileClass, bool hidden, bool locked, int fileStatus, bool isOnSite)
		:
			base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, 
			fileName, checksum, fileSize, modDate, checkinDate, isOnSite)
		{
			m_checkedOut = checkedOut;
			m_checkoutFolderId = checkoutFolderId;
			m_checkoutLocalSpec = checkoutLocalSpec;
			m_checkoutMachine = checkoutMachine;
			m_checkoutUserId = checkoutUserId;
			m_maxCkInIterationNumber = maxCkInIterationNumber;
			m_fileClassification = (FileClassification) fileClass;
			m_hidden = hidden;
			m_locked = locked;
			m_fileStatus = (FileStatus) fileStatus;
		}

		/// <summary>
		/// Cloaked form that keeps only the two ids. Dates become DateTime.MinValue, numbers 0,
		/// text ObjectResources.CloakedString, and active true. The checkout user is -1, the
		/// classification None and the status Unknown. FileBuilder.MakeCloaked uses this
		/// constructor to replace a built entry.
		/// </summary>
		public File(long fileIterationId, long fileMasterId) : 
			base(
				fileIterationId, DateTime.MinValue, 0, ObjectResources.CloakedString, 
				true, fileMasterId, 
				0, ObjectResources.CloakedString, ObjectResources.CloakedString, 0, 0, 
				DateTime.MinValue, DateTime.MinValue)
		{
			m_checkedOut = false;
			m_checkoutFolderId = 0;
			m_checkoutLocalSpec = ObjectResources.CloakedString;
			m_checkoutMachine = ObjectResources.CloakedString;
			m_checkoutUserId = -1;
			m_maxCkInIterationNumber = 0;
			m_fileClassification = FileClassification.None;
			m_hidden = false;
			m_locked = false;
			m_cloaked = true;
			m_fileStatus = FileStatus.Unknown;
		}

		/// <summary>
		/// Copies every value of file except the on-site flag, which comes from isOnSite. The
		/// cloaked flag is not copied, so the copy always reports Cloaked as false.
		/// </summary>
		public File (File file, bool isOnSite) : 
			base (file.FileIterationId, file.CreateDate, file.CreateUserId, file.CreateUserName,
				file.Active, file.FileMasterId, file.IterationNumber, file.Comment, file.FileName,
				file.Checksum, file.FileSize, file.ModDate, file.CheckinDate, isOnSite)
		{
			m_checkedOut = file.CheckedOut;
			m_checkoutFolderId = file.CheckoutFolderId;
			m_checkoutLocalSpec = file.CheckoutLocalSpec;
			m_checkoutMachine = file.CheckoutMachine;
			m_checkoutUserId = file.CheckoutUserId;
			m_maxCkInIterationNumber = file.MaxCkInIterationNumber;
			m_fileClassification = file.FileClassification;
			m_hidden = file.Hidden;
			m_locked = file.Locked;
			m_fileStatus = file.FileStatus;
		}

		///<summary>Indicates whether this file iteration is currently checked out.</summary>
		public bool CheckedOut
		{
			get {return m_checkedOut;}
		}

		public long CheckoutFolderId
		{
			get {return m_checkoutFolderId;}
		}

		public string CheckoutLocalSpec
		{
			get { return m_checkoutLocalSpec;}
		}

		///<summary>Returns the checkout machine, if this file is presently checked out.</summary>
		public string CheckoutMachine
		{
			get {return m_checkoutMachine;}
		}

		///<summary>Returns the checkout user, if this file is presently checked out.</summary>
		public long CheckoutUserId
		{
			get {return m_checkoutUserId;}
		}

		/// <summary>
		/// FileBuilder reads this from its own column, separate from the iteration's
		/// IterationNumber.
		/// </summary>
		public int MaxCkInIterationNumber
		{
			get { return m_maxCkInIterationNumber;}
		}

		public FileClassification FileClassification
		{
			get { return m_fileClassification;}
		}

		///<summary>Returns the locked state of this file.</summary>
		public bool Locked
		{
			get { return m_locked;}
		}

		public bool Hidden
		{
			get { return m_hidden;}
		}
		/// <summary>
		/// True only for a File created by the ids-only constructor.
		/// </summary>
		public bool Cloaked
		{
			get { return m_cloaked;}
		}
		public FileStatus FileStatus
		{
			get { return m_fileStatus;}
		}

		/// <summary>
		/// Marked Obsolete; it returns the same field as MaxCkInIterationNumber.
		/// </summary>
		[Obsolete("use MaxCkInIterationNumber property")]
		public int MaxIterationNumber
		{
			get { return m_maxCkInIterationNumber;}
		}

	}
}
