using System;

namespace Connectivity.Document.Objects {
	/// <summary>
	/// Summary description for FileAssociationBase.
	/// </summary>
	public class FileAssociationBase : Connectivity.Core.Objects.Association
	{
		#region Private Members

		/// <summary>
		/// Adds a type and a source to the common association fields; both are read-only after
		/// construction.
		/// </summary>
		private AssociationTypeEnum m_associationType;
		/// <summary>
		/// This default is replaced by the constructor argument, so Source may still be null if a
		/// null is passed.
		/// </summary>
		private string m_source = string.Empty;

		#endregion

		#region Constructors

		/// <summary>
		/// Constructor to construct version objects from the database results
		/// </summary>
		/// <param name="fileAssociationId"></param>
		/// <param name="createDate"></param>
		/// <param name="createUserId"></param>
		/// <param name="createUserName"></param>
		/// <param name="fromId"></param>
		/// <param name="toId"></param>
		/// <param name="active"></param>
		/// <param name="associationType"></param>
		/// <param name="source"></param>
		public FileAssociationBase(long fileAssociationId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active, AssociationTypeEnum associationType, string source) : base(fileAssociationId, createDate, createUserId, createUserName, fromId, toId, active)
		{
			// The base constructor has already stored the id, dates, user and end-point ids by
			// this point.
			m_associationType = associationType;
			m_source = source;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns the association type (ie attach, 2d dependency, 3d, etc.)
		/// </summary>
		public AssociationTypeEnum AssociationType
		{
			get { return m_associationType; }
		}

		/// <summary>
		/// Returns the source of the association, for use when searching.
		/// </summary>
		public string Source
		{
			get { return m_source; }
		}

		#endregion
    }
}
