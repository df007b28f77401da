namespace Connectivity.Core.Objects
{
	public class ResourceSummary
	{
		public readonly int	ResourcesCount;		// Number of files in working folder
		public readonly long ResourcesSize;		// Total size of all resources

		/// <summary>
		/// Both fields stay 0, which makes this a neutral starting value for AddSummary.
		/// </summary>
		public ResourceSummary() : base()
		{}

		public ResourceSummary(int count, long size) : base()
		{
			ResourcesCount = count;
			ResourcesSize = size;
		}

		/// <summary>
		/// Returns a new summary and leaves both inputs unchanged. For example, (2, 100) plus (3,
		/// 50) gives (5, 150).
		/// </summary>
		public ResourceSummary AddSummary(ResourceSummary newSummary)
		{
			return new ResourceSummary(ResourcesCount + newSummary.ResourcesCount, 
										ResourcesSize + newSummary.ResourcesSize);
		}
	}
}
