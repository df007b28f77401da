/*
 * Signs in, then points a knowledge library service at the same host with the session's user id
 * and ticket in its security header. It then adds a partition and a library and looks the library
 * up five ways. Finally it links an update partition, deletes both libraries it added and signs
 * out.
 */
using System;
using CreateVault.KnowledgeLibrary;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;

// Every call of 024's knowledge library client against the running server (scripts/server.sh):
//   mono KnowledgeLibraryExample.exe [host:port] [user] [password]
class Program
{
	static int Main(string[] args)
	{
		// With no arguments, it connects to the local server on port 8280 as Administrator with an
		// empty password.
		string host = args.Length > 0 ? args[0] : "127.0.0.1:8280";
		string user = args.Length > 1 ? args[1] : "Administrator";
		string password = args.Length > 2 ? args[2] : "";

		SecurityContext context = SecurityServiceMethods.SignIn(host, user, password, null);
		Console.WriteLine("Signed in as user " + context.UserID + " on " + context.RemoteHost);

		KnowledgeLibraryService service = new KnowledgeLibraryService();
		service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, host);
		service.SecurityHeaderValue = new SecurityHeader();
		service.SecurityHeaderValue.UserId = context.UserID;
		service.SecurityHeaderValue.Ticket = context.Ticket;

		// The time suffix makes each run's names differ. For example, 14:05:09 gives
		// Partition140509 and Library140509.
		string suffix = DateTime.Now.ToString("HHmmss");
		string partition = "Partition" + suffix;
		service.AddLibraryPartition(partition, "Example partition " + suffix);
		foreach (LibraryPartition each in service.GetAllLibraryPartitions())
			Console.WriteLine("Partition " + each.Id + " (" + each.DispName + ")");

		Guid guid = Guid.NewGuid();
		KnowledgeLibrary library = service.AddKnowledgeLibrary("Library" + suffix, guid, partition);
		Console.WriteLine("Added library " + library.Name + " id " + library.Id + " in " + library.PartitionId);
		Print("All", service.GetAllKnowledgeLibraries());
		Print("By id", service.FindKnowledgeLibrariesByIds(new long[] { library.Id }));
		Print("By guid", service.FindKnowledgeLibraries(new Guid[] { guid }, partition));
		Print("By partition", service.FindKnowledgeLibrariesByPartitionId(partition));
		Print("By name", service.FindKnowledgeLibrariesByNames(new string[] { library.Name }));
		SiteCompat compat = service.GetSiteCompatibilityWithKnowledgeLibrary(library.Name);
		Console.WriteLine("Site compatibility: " + compat.Status);

		// The update partition is the first name plus "b", for example Partition140509b.
		string next = partition + "b";
		service.AddLibraryPartition(next, "Example partition " + suffix + " (updated)");
		service.AddLibraryPartitionUpdateAssociation(partition, next);
		Console.WriteLine("Partition " + partition + " now updated by " + next);

		KnowledgeLibrary second = service.AddKnowledgeLibrary("Library" + suffix + "b", Guid.NewGuid(), partition);
		// Both libraries added to the partition are deleted, the second by id and the first by
		// name, before the partition is listed again.
		service.DeleteLibraryById(second.Id);
		service.DeleteLibraryByName(library.Name);
		Print("After deleting both", service.FindKnowledgeLibrariesByPartitionId(partition));
		SecurityServiceMethods.SignOut(context);
		return 0;
	}

	static void Print(string what, KnowledgeLibrary[] libraries)
	{
		// A null result prints as a count of 0 and lists nothing.
		Console.WriteLine(what + ": " + (libraries == null ? 0 : libraries.Length));
		if (libraries != null)
			foreach (KnowledgeLibrary each in libraries)
				Console.WriteLine("  " + each.Name + " id " + each.Id + " guid " + each.LibraryGuid + " partition " + each.PartitionId);
	}
}
