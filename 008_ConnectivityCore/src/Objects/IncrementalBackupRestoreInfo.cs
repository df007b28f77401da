namespace Connectivity.Core.Objects
{
	/// <summary>
	/// holds incremental backup/restore information
	/// </summary>
	public class IncrementalBackupRestoreInfo
	{
		private int noOfDaysFromLastIncBackup;
		private int noOfIncBackupsFromLastFullBackup;
		private bool isServerEligibleForInc;

		/// <summary>
		/// ctor
		/// </summary>
		public IncrementalBackupRestoreInfo() 
		{
			// -1 marks that no incremental backup has been recorded, which keeps it distinct from
			// zero days ago.
			noOfDaysFromLastIncBackup = -1;
			noOfIncBackupsFromLastFullBackup = 0;
			isServerEligibleForInc = false;
		}

		/// <summary>
		/// gets/sets no of days from last Inc backup
		/// </summary>
		public int DaysFromLastIncrementalBackup
		{
			set
			{
				noOfDaysFromLastIncBackup = value;
			}
			get
			{
				return noOfDaysFromLastIncBackup;
			}
		}

		/// <summary>
		/// gets/sets count of Incremental back is made from last full backup
		/// </summary>
		public int IncrementalBackupsCount
		{
			set
			{
				noOfIncBackupsFromLastFullBackup = value;
			}
			get
			{
				return noOfIncBackupsFromLastFullBackup;
			}
		}

		/// <summary>
		/// gets true if inc backup is enabled and there any inc. backups for this site from last full backup
		/// else false
		/// </summary>
		public bool IsServerEligibleForIncRestore
		{
			set
			{
				isServerEligibleForInc = value;
			}
			get
			{
				return isServerEligibleForInc;
			}
		}
	}
}
