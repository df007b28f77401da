using System;
using Connectivity.Core.Database;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The presence of this attribute indicates whether the target operation can be
	/// executed inside a transaction (defaults to true).
	/// </summary>
	[AttributeUsage(AttributeTargets.Class)]
	public class TransactableOperationAttribute : Attribute
	{
		/// <summary>
		/// Starts as true, so a class marked with the attribute and no argument counts as
		/// transactable.
		/// </summary>
		private bool m_isTransactable = true;

		/// <summary>
		/// Constructor (Defaults to transactible)
		/// </summary>
		public TransactableOperationAttribute()
		{}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="istransactable">Whether the operation should be executed in a transaction</param>
		public TransactableOperationAttribute(bool istransactable)
		{
			m_isTransactable = istransactable;
		}

		/// <summary>
		/// Whether the operation should be executed in a transaction
		/// </summary>
		public bool IsTransactable
		{
			// Read-only; the value is fixed once the attribute is built.
			get { return m_isTransactable; }
		}
	}
}
