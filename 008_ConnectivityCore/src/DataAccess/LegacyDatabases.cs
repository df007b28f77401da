using System;
using System.Collections;
using System.Data;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Reads and mends a database given by name (attached, restored or migrated ones), each call
	/// in a transaction of its own on that database.
	/// </summary>
	public class LegacyDatabases
	{
		private const string DATABASE_VERSION_OPTION = "Database Version";

		public static ArrayList GetProducts(string databaseName, KnowledgeDatabaseType databaseType)
		{
			using (new AdhocTransaction(TransactionReqs.Supported, databaseName))
			{
				return KnowledgeMasters.GetProducts();
			}
		}

		/// <summary>
		/// The kind of database, told by the id option its install writes.
		/// </summary>
		public static KnowledgeDatabaseType GetDatabaseType(string databaseName)
		{
			using (new AdhocTransaction(TransactionReqs.Supported, databaseName))
			{
				if (KnowledgeMasters.GetKnowledgeOption("_MasterId") != null)
					return KnowledgeDatabaseType.Master;
				if (KnowledgeMasters.GetKnowledgeOption("_VaultId") != null)
					return KnowledgeDatabaseType.Vault;
				if (KnowledgeMasters.GetKnowledgeOption("_LibraryId") != null)
					return KnowledgeDatabaseType.Library;
				return KnowledgeDatabaseType.Unknown;
			}
		}

		public static VaultVersion GetSchemaVersion(string databaseName, KnowledgeDatabaseType databaseType)
		{
			using (new AdhocTransaction(TransactionReqs.Supported, databaseName))
			{
				string version = KnowledgeMasters.GetKnowledgeOption(DATABASE_VERSION_OPTION);
				return (version == null || version.Length == 0) ? new VaultVersion(VaultVersion.ZERO) : new VaultVersion(version);
			}
		}

		/// <summary>
		/// Forgets which sites hold which iterations (a restored or attached vault starts anew).
		/// </summary>
		public static void DeleteItersites(string databaseName)
		{
			using (AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.Requires, databaseName))
			{
				SqlAccess.ExecuteNonQuery(CommandType.Text, "DELETE FROM IterSite");
				transaction.SetComplete();
			}
		}
	}
}
