using System;

using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The options and schema version of the database of the active transaction.
	/// </summary>
	public class LegacyVersions
	{
		/// <summary>
		/// The schema version this code creates and migrates to (the end of the migration chain).
		/// </summary>
		private static readonly VaultVersion LATEST_SCHEMA_VERSION = new VaultVersion(6, 0, 6);

		public static string GetOptionValue(string optionName)
		{
			return KnowledgeMasters.GetKnowledgeOption(optionName);
		}

		public static void SetOptionValue(string optionName, string optionValue)
		{
			KnowledgeMasters.SetKnowledgeOption(optionName, optionValue);
		}

		/// <summary>
		/// Removes the option: SetKnowledgeOption with a null value deletes it.
		/// </summary>
		public static void DeleteOptionValue(string optionName)
		{
			KnowledgeMasters.SetKnowledgeOption(optionName, null);
		}

		public static VaultVersion GetLatestSchemaVersion(KnowledgeDatabaseType databaseType)
		{
			return new VaultVersion(LATEST_SCHEMA_VERSION);
		}
	}
}
