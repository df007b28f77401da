/*
 * Association subtype that adds a source string and exposes the inherited association id as
 * DependencyId.
 */
namespace Connectivity.Document.Objects
{
	using System;
	using Connectivity.Core.Objects;

	public class Dependency : Association
	{
		string m_source = string.Empty;
		public Dependency(long dependencyId, DateTime createDate, long createUserId, string createUserName, long fromId, long toId, bool active, string source) : base(dependencyId, createDate, createUserId, createUserName, fromId, toId, active)
		{
			m_source = source;
		}
		/// <summary>
		/// Only an alias: it returns the base AssociationId and stores nothing extra.
		/// </summary>
		public long DependencyId { get {return base.AssociationId; } }
		public string Source { get {return m_source; } } 
	}
}
