using System;

using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// A Transaction is the context by which code within Core should
	/// perform any operation that requires any relationship or knowledge
	/// of a knowledge vault.  This includes knowledge, link, relationship,
	/// formtype, view and other IDDS related tasks.
	/// Creating a transaction will "sign you in" to the database necessary
	/// as defined by the transactionReqs parameter.
	/// transactionReqs can be an ORed collection of any known TransactionReqs
	/// enumeration item.  Be very careful when doing this, however, because
	/// by not properly limited that reqs then your context can be very wide
	/// and tough to manage later on.
	/// </summary>
	public class Transaction : TransactionBase
	{
		private SystemPrincipal temporaryPrincipal;

		/// <summary>
		/// Inherits the database user of the transaction already active on this thread context, so
		/// a nested transaction signs in as the same user; only the outermost one falls back to the
		/// Site user.
		/// </summary>
		public Transaction(TransactionReqs transactionReqs, DatabaseReqs databaseReqs)
					: this(transactionReqs, 
					        databaseReqs, 
					        (ActiveTransactionContext == null) ? DatabaseUser.Site : ActiveTransactionContext.DatabaseUser)
		{
		}

		/// <summary>
		/// Same user inheritance as the DatabaseReqs overload: the active transaction's user wins,
		/// and Site is used only when none is active.
		/// </summary>
		public Transaction(TransactionReqs transactionReqs, KnowledgeDatabase database)
					: this(transactionReqs, 
					        database, 
					        (ActiveTransactionContext == null) ? DatabaseUser.Site : ActiveTransactionContext.DatabaseUser)
		{
		}

		internal Transaction(TransactionReqs transactionReqs, 
								DatabaseReqs databaseReqs, 
								DatabaseUser databaseUser)
		{
			// With RequiresNone no context is set up at all, so this transaction never becomes the
			// active one and Dispose only reaches the base class.
			if (databaseReqs != DatabaseReqs.RequiresNone)
			{
				SetupTransactionContext(transactionReqs, new _TransactionDatabase(databaseReqs), databaseUser);
			}			
		}

		internal Transaction(TransactionReqs transactionReqs, 
								KnowledgeDatabase database, 
								DatabaseUser databaseUser)
		{
			DatabaseReqs databaseReqs;

			// Only vaults and libraries get a temporary principal; any other database type returns
			// before SetupTransactionContext, leaving the transaction without a context.
			switch (database.DatabaseType)
			{
				case KnowledgeDatabaseType.Vault :
					databaseReqs = AssignPrincipal(database as KnowledgeVault);
					break;

				case KnowledgeDatabaseType.Library :
					databaseReqs = AssignPrincipal(database as KnowledgeLibrary);
					break;

				default :
					return;
			}

			// The temporary principal must be assigned before the _TransactionDatabase is built,
			// because its constructor resolves the database name from
			// SystemPrincipal.CurrentPrincipal.
			SetupTransactionContext(transactionReqs, new _TransactionDatabase(databaseReqs), databaseUser);
		}

		protected Transaction()
		{
		}

		/// <summary>
		/// Signs into the vault for a fresh token but keeps the current library, so only the vault
		/// side of the principal changes.
		/// </summary>
		DatabaseReqs AssignPrincipal(KnowledgeVault vault)
		{
			// Called through a variable: Mono's JIT calls new X().M() directly, past the service sink.
			SecurityService securityService = new SecurityService();
			Token token = securityService.SignIntoVault(vault.DatabaseName);
			temporaryPrincipal = SystemPrincipal.Assign(token, SystemPrincipal.CurrentPrincipal.KnowledgeLibrary);
			return DatabaseReqs.RequiresVault;
		}

		/// <summary>
		/// Keeps the current token and swaps only the library name; no sign-in call is needed.
		/// </summary>
		DatabaseReqs AssignPrincipal(KnowledgeLibrary library)
		{
			temporaryPrincipal = SystemPrincipal.Assign(SystemPrincipal.CurrentPrincipal.Token, library.DatabaseName);
			return DatabaseReqs.RequiresLibrary;
		}

		public override void Dispose()
		{
			// The temporary principal is released before the base context, the reverse of the
			// order they were set up in.
			if (temporaryPrincipal != null)
			{
				temporaryPrincipal.Dispose();
			}
			base.Dispose ();
		}


		/// <summary>
		/// Captures the resolved database name and type once at construction; later changes to the
		/// current principal do not affect Name or Type.
		/// </summary>
		protected class _TransactionDatabase : TransactionDatabase
		{
			string m_databasename;
			KnowledgeDatabaseType m_databasetype;  

			public _TransactionDatabase(DatabaseReqs requirements)
			{
				// if we have a parameter here, use it to set the type.  Otherwise, leave Unknown
				m_databasename = SystemPrincipal.CurrentPrincipal.ResolveDatabaseName(requirements);

				// RequiresNone and any combined flag value fall to Unknown.
				switch (requirements)
				{
					case DatabaseReqs.RequiresLibrary:
						m_databasetype = KnowledgeDatabaseType.Library;
						break;
					case DatabaseReqs.RequiresVault:
						m_databasetype = KnowledgeDatabaseType.Vault;
						break;
					case DatabaseReqs.RequiresSystem:
						m_databasetype = KnowledgeDatabaseType.KnowledgeVaultMaster;
						break;
					default:
						m_databasetype = KnowledgeDatabaseType.Unknown;
						break;
				}
			}

			public override string Name
			{
				get { return m_databasename; }
			}

			public override KnowledgeDatabaseType Type
			{
				get 
				{ 
					return this.m_databasetype; 
				}
			}
		}
	}
}
