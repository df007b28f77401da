using System;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// This Transaction is only to be used when accessing databases in
	/// ways that are outside of the standard required framework of the
	/// system.  This should only be used in Kstore, when calling
	/// KnowledgeFactory methods to create a new database.
	/// </summary>
	/// <remarks>
	/// If you are accessing a database with this transaction object, 
	/// you should follow the KISkStoreContext() class pattern:
	/// - call InformAnnotationof(Transaction.ActiveTransaction);
	/// - try{}
	/// - finally 
	/// - call InformAnnotationOf(ActiveTransaction=null)
	/// </remarks>
	internal class AdhocTransaction : TransactionBase
	{
		/// <summary>
		/// Always signs in as the System user; the name is used as given, with no principal
		/// involved.
		/// </summary>
		public AdhocTransaction(TransactionReqs transactionReqs, string databaseName)
					: this(transactionReqs, 
					        databaseName, 
					        DatabaseUser.System)
		{
			// using system does not matter with AdhocTransactions because there
			// is no security for them.  We are free to use System user.
		}

		public AdhocTransaction(TransactionReqs transactionReqs, string databaseName, DatabaseUser databaseuser)
		{
			SetupTransactionContext(transactionReqs, new AdhocTransaction._TransactionDatabase(databaseName), databaseuser);
		}


		/// <summary>
		/// Type is always Unknown because only a raw name is known here, not the kind of database.
		/// </summary>
		private class _TransactionDatabase : TransactionDatabase
		{
			string m_databasename;

			public _TransactionDatabase(string databasename)
			{
				m_databasename = databasename;
			}

			public override string Name
			{
				get { return m_databasename; }
			}

			public override KnowledgeDatabaseType Type
			{
				get 
				{ 
					return KnowledgeDatabaseType.Unknown; 
				}
			}
		}
	}
}
