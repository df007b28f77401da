using System;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The change state that incremental backup and restore rest on, kept as knowledge options
	/// of the system database: the state id of the last backup, whether an administrator changed
	/// the system since, and which databases users changed since (database and first method).
	/// Changes are recorded only while incremental backup/restore is enabled.
	/// </summary>
	public class MetadataState
	{
		private const string STATE_ID_OPTION = "MetadataStateId";
		private const string SYSTEM_CHANGE_OPTION = "MetadataSystemChange";
		private const string USER_CHANGE_OPTION = "MetadataUserChange";
		private const string ADMINISTRATOR_OPERATION = "AdministratorOperation";

		private static readonly MetadataState s_instance = new MetadataState();

		private MetadataState()
		{
		}

		public static MetadataState Instance
		{
			get { return s_instance; }
		}

		/// <summary>
		/// Called by the installs: a new master starts with no state id and no changes (written to
		/// the database being installed); a new vault or library adds nothing, its creation is an
		/// administrator operation that the service records.
		/// </summary>
		public static void Initialize(bool master)
		{
			if (master)
			{
				KnowledgeMasters.SetKnowledgeOption(STATE_ID_OPTION, string.Empty);
				KnowledgeMasters.SetKnowledgeOption(SYSTEM_CHANGE_OPTION, string.Empty);
				KnowledgeMasters.SetKnowledgeOption(USER_CHANGE_OPTION, string.Empty);
			}
		}

		public void OnAdministratorOperation()
		{
			using (Transaction transaction = new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
			{
				if (KnowledgeMasters.IncrementalBackupRestore.Enabled)
				{
					KnowledgeMasters.SetKnowledgeOption(SYSTEM_CHANGE_OPTION, ADMINISTRATOR_OPERATION);
				}
				transaction.SetComplete();
			}
		}

		/// <summary>
		/// Records that a user changed the database by calling method; the first change of each
		/// database since the last reset is kept.
		/// </summary>
		public void SetUserChanged(string database, string method)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
			{
				string changes = ReadOption(USER_CHANGE_OPTION);
				if (FindUserChange(changes, database) == null)
				{
					string entry = database + "|" + method;
					KnowledgeMasters.SetKnowledgeOption(USER_CHANGE_OPTION, changes.Length == 0 ? entry : changes + "\n" + entry);
				}
				transaction.SetComplete();
			}
		}

		public void ResetChangeState()
		{
			using (Transaction transaction = new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
			{
				KnowledgeMasters.SetKnowledgeOption(SYSTEM_CHANGE_OPTION, string.Empty);
				KnowledgeMasters.SetKnowledgeOption(USER_CHANGE_OPTION, string.Empty);
				transaction.SetComplete();
			}
		}

		public string StateID
		{
			get
			{
				using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
				{
					return ReadOption(STATE_ID_OPTION);
				}
			}
			set
			{
				using (Transaction transaction = new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
				{
					KnowledgeMasters.SetKnowledgeOption(STATE_ID_OPTION, value);
					transaction.SetComplete();
				}
			}
		}

		public ChangeState SystemChangeState()
		{
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
			{
				string detail = ReadOption(SYSTEM_CHANGE_OPTION);
				return new ChangeState(null, detail.Length > 0, detail);
			}
		}

		/// <summary>
		/// The user change state of one database, or with null that of the first database users
		/// changed (Database stays null when none was changed).
		/// </summary>
		public ChangeState UserChangeState(string database)
		{
			string changes;
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
			{
				changes = ReadOption(USER_CHANGE_OPTION);
			}
			if (database == null)
			{
				string[] entries = changes.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
				if (entries.Length == 0)
				{
					return new ChangeState(null);
				}
				string[] first = entries[0].Split('|');
				return new ChangeState(first[0], true, first.Length > 1 ? first[1] : string.Empty);
			}
			string method = FindUserChange(changes, database);
			return method == null ? new ChangeState(database) : new ChangeState(database, true, method);
		}

		private static string ReadOption(string name)
		{
			string value = KnowledgeMasters.GetKnowledgeOption(name);
			return value == null ? string.Empty : value;
		}

		private static string FindUserChange(string changes, string database)
		{
			foreach (string entry in changes.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries))
			{
				string[] parts = entry.Split('|');
				if (string.Compare(parts[0], database, true) == 0)
				{
					return parts.Length > 1 ? parts[1] : string.Empty;
				}
			}
			return null;
		}
	}
}
