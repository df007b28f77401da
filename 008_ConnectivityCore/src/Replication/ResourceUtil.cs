/*
 * Looks up replication message strings by name in one ResourceManager shared by all callers, built
 * once from this assembly's ReplicationResources.
 */
using System;
using System.Resources;

namespace Connectivity.Core.Replication
{
	/// <summary>
	/// The replication messages (ReplicationResources).
	/// </summary>
	internal static class ResourceUtil
	{
		private static readonly ResourceManager s_resources =
			new ResourceManager("Connectivity.Core.Replication.ReplicationResources", typeof(ResourceUtil).Assembly);

		public static string GetString(string name)
		{
			return s_resources.GetString(name);
		}
	}
}
