using System;

using Exceptions = Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Information about a relationship class and its given type
	/// </summary>
	[Serializable]
	public class RelationshipClass
	{
		#region Fields
		// Private variables to store the relationship class information
		// Available to user through public properties
		//
		private long m_Id;
		private string m_Name;
		private RelationshipType m_typeId;
		private EntityClass m_parentClassId;
		private EntityClass m_childClassId;
		private string m_relationshipView;

		#region Constructor
		/// <summary>
		/// Constructor accepting all values
		/// </summary>
		/// <param name="relationshipClassID">Unique id of the relationship class in the database</param>
		/// <param name="relationshipName">Unique name of the relationship class</param>
		/// <param name="relationshipTypeID">RelationshipType assocated with this class</param>
		/// <param name="parentEntityClassID">Entity class of the parent entity</param>
		/// <param name="childEntityClassID">Entity class of the child entity</param>
		/// <param name="relationshipView">A view of the relationship</param>
		public RelationshipClass(long relationshipClassID, string relationshipName, RelationshipType relationshipTypeID, EntityClass parentEntityClassID, EntityClass childEntityClassID, string relationshipView)
		{
			// The relationship class holds its values from construction and is read-only after
			// that.
			m_Id = relationshipClassID;
			m_Name = relationshipName;
			m_typeId = relationshipTypeID;
			m_parentClassId = parentEntityClassID;
			m_childClassId = childEntityClassID;
			m_relationshipView = relationshipView;
		}

		#endregion

		#endregion

		#region Properties
		/// <summary>
		/// Unique id of the relationship class in the database
		/// </summary>
		public long RelationshipClassID
		{
			get { return m_Id; }

		}
		/// <summary>
		/// Unique name of the relationship class
		/// </summary>
		public string RelationshipName
		{
			get { return m_Name; }
		}

		/// <summary>
		/// Associated Relationship Type
		/// </summary>
		public RelationshipType RelationshipTypeID
		{
			get { return m_typeId; }
		}

		/// <summary>
		/// Entity Class of the Parent entity in the relationship
		/// </summary>
		public EntityClass ParentEntityClassID
		{
			get { return m_parentClassId; }
		}

		/// <summary>
		/// Entity class of the Child entity in the Relationship
		/// </summary>
		public EntityClass ChildEntityClassID
		{
			get { return m_childClassId; }
		}

		/// <summary>
		/// View of the relationship class
		/// </summary>
		public string RelationshipView
		{
			get { return m_relationshipView; }
		}
		#endregion
	}
}
