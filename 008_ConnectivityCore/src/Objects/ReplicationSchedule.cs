/*
 * Read-only records that pair a server and vault GUID with replication schedules, each having an
 * id, next replicate date, frequency and validate-only flag.
 */
using System;
using System.Collections.Generic;


namespace Connectivity.Core.Objects
{
	public class ReplicationSchedule
	{
		public readonly string Server;
		public readonly Guid VaultGuid;
		/// <summary>
		/// The list is kept as passed, and readonly fixes only the reference, so callers can still
		/// add or remove schedules.
		/// </summary>
		public readonly List<Schedule> Schedules;

		public ReplicationSchedule(string server, Guid vaultguid, List<Schedule> schedules)
		{
			Server = server;
			VaultGuid = vaultguid;
			Schedules = schedules;
		}
	}

	public class Schedule
	{
		public readonly long ID;
		public readonly DateTime NextReplicateDate;
		public readonly long Frequency;
		public readonly bool ValidateOnly;

		public Schedule(long id, DateTime nextsync, long frequency, bool validateonly)
		{
			ID = id;
			NextReplicateDate = nextsync;
			Frequency = frequency;
			ValidateOnly = validateonly;
		}
	}
}
