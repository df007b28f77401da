namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Summary description for FileAssociation.
	/// </summary>
	public class FileAssociation : FileAssociationBase
	{
		#region Private Members

		/// <summary>
		/// The base association's fields are copied from an existing instance, so the two objects
		/// share those values but stay separate.
		/// </summary>
		private File m_parentFile;
		private File m_childFile;

		#endregion

		#region Constructors

        /// <summary>
        /// baseFileAssociation must not be null, because its members are read to build the base
        /// class.
        /// </summary>
        public FileAssociation(FileAssociationBase baseFileAssociation, File parentFile, File childFile) : base(baseFileAssociation.AssociationId, baseFileAssociation.CreateDate, baseFileAssociation.CreateUserId, baseFileAssociation.CreateUserName, baseFileAssociation.FromId, baseFileAssociation.ToId, baseFileAssociation.Active, baseFileAssociation.AssociationType, baseFileAssociation.Source)
		{
			// The files are stored as given; nothing checks that they match FromId and ToId.
			m_parentFile = parentFile;
			m_childFile = childFile;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns the source/parent file of this association.
		/// </summary>
		public File ParentFile
		{
			get { return m_parentFile; }
		}


		/// <summary>
		/// Return the associated/child file of the source for this association.
		/// </summary>
		public File ChildFile
		{
			get { return m_childFile; }
		}

		#endregion
    }
}
