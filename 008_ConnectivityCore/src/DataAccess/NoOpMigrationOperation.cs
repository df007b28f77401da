namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// A MigrationOperation that doesn't do anything, callers should use just one
	/// instance of this class for all no-op migration requirements, because it's stateless
	/// </summary>
	public class NoOpMigrationOperation : MigrationOperation
	{
		#region " * Private Constructors *"

		/// <summary>
		/// Private so that Instance is the only object of this type.
		/// </summary>
		private NoOpMigrationOperation()
		{
		}

		#endregion

		#region " * Public Methods *"

		/// <summary>
		/// Does nothing
		/// </summary>
		public void Execute()
		{
			// this space intentionally left blank
		}

		#endregion

		#region " * Public Static Members *"

		/// <summary>
		/// Singleton instance, should be used rather than creating a new instance every time
		/// you need a no-op migration (this is a thread-safe object so can be used anywhere)
		/// </summary>
		public static readonly NoOpMigrationOperation Instance = new NoOpMigrationOperation();

		#endregion
	}
}
