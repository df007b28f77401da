/*
 * Master record for a file. It adds the file name, the checkout state (flag, folder id, local
 * spec, machine) and an attributes value to the base master's id, creation data and active flag.
 * All values are fixed at construction and read through getters.
 */
namespace Connectivity.Document.Objects
{
	using System;
	public class FileMaster : Connectivity.Core.Objects.Master
	{
		string m_fileName;
		bool m_checkedOut = false;
		long m_checkoutFolderId = -1;
		string m_checkoutLocalSpec;
		string m_checkoutMachine;
		long m_fileAttributes;
		/// <summary>
		/// Only the id, creation data and active flag go to the base; the caller's checkout fields
		/// and attributes are kept here, and attributes is exposed as FileAttributes.
		/// </summary>
		public FileMaster(long fileMasterId, DateTime createDate, long createUserId, string createUserName, bool active, bool checkedOut, long checkoutFolderId, string checkoutLocalSpec, string checkoutMachine, string fileName, long attributes) : base(fileMasterId, createDate, createUserId, createUserName, active)
		{
			m_checkedOut = checkedOut;
			m_checkoutFolderId = checkoutFolderId;
			m_checkoutLocalSpec = checkoutLocalSpec;
			m_checkoutMachine = checkoutMachine;
			m_fileName = fileName;
			m_fileAttributes = attributes;
		}
		/// <summary>
		/// Alias for the inherited MasterId, which is the only place the id is stored.
		/// </summary>
		public long FileMasterId { get {return base.MasterId;}}
		public bool CheckedOut { get {return m_checkedOut;}}
		public long CheckoutFolderId { get {return m_checkoutFolderId;}}
		public string CheckoutLocalSpec { get {return m_checkoutLocalSpec;}}
		public string CheckoutMachine { get {return m_checkoutMachine;}}
		public string FileName { get {return m_fileName;}}
		public long FileAttributes { get {return m_fileAttributes;}}
	}
}
