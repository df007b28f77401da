/*
 * Describes one restriction on a delete: an integer code, a text parameter, and the child and
 * parent object ids involved. The three-argument constructor uses ObjectResources.CloakedString as
 * the parameter.
 */
using System.Data.SqlTypes;
using Connectivity.Core;
using Connectivity.Core.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Util
{
	public class DeleteRestriction
	{
		private int m_code;
		private string m_param;
		private long m_childObjId;
		private long m_parentObjId;

		public DeleteRestriction(int code, string param, 
			long childObjId, long parentObjId)
		{
			m_code = code;
			m_param = param;
			m_childObjId = childObjId;
			m_parentObjId = parentObjId;
		}

		/// <summary>
		/// Chains to the main constructor, with ObjectResources.CloakedString taking the place of
		/// param.
		/// </summary>
		public DeleteRestriction(int code,
			long childObjId, long parentObjId):
			this (code, ObjectResources.CloakedString, childObjId, parentObjId)
		{
		}

		public int Code { get { return m_code;} }
		public string Param { get { return m_param;} }
		public long ChildObjectId { get { return m_childObjId;} }
		public long ParentObjectId { get { return m_parentObjId;} }
	}
}
