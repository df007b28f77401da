using System;
using System.IO;
using ClientLibraries.Tests;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using Folder = Connectivity.Services.Document.Folder;

namespace Connectivity.Tests
{
	// One server for the document and component tests (two servers installing at once trip over
	// each other in MariaDB).
	[Xunit.CollectionDefinition("Vault")]
	public class VaultCollection : Xunit.ICollectionFixture<Vault>
	{
	}

	// A server of its own with one vault, signed in as Administrator, and a local working folder.
	public sealed class Vault : IDisposable
	{
		public readonly ClientServer Server = new ClientServer();
		public readonly SecurityContext Context;
		public readonly Service<Purge.Restriction> Service;
		public readonly string Local = Path.Combine(Path.GetTempPath(), "clienttest-local-" + Guid.NewGuid().ToString("N"));

		public Vault()
		{
			try
			{
				string vault = Server.CreateVault("v");
				Context = SecurityServiceMethods.SignIn(Server.Host, "Administrator", "", vault);
				Service = new Service<Purge.Restriction>(Context);
				Directory.CreateDirectory(Local);
			}
			catch (Exception)
			{
				Server.Dispose();
				throw;
			}
		}

		public string Write(string name, string text)
		{
			string path = Path.Combine(Local, name);
			System.IO.File.WriteAllText(path, text);
			return path;
		}

		public Folder NewFolder(string name)
		{
			return Service.FolderServices.AddFolder(Service.FolderServices.GetRootFolder(), name, false);
		}

		public Connectivity.Services.Document.File AddFile(Folder folder, string name, string text, long[] dependsOn = null, BOMData bom = null)
		{
			// One source per dependency (none known here).
			return Service.FolderServices.AddFile(folder, Write(name, text), "added", dependsOn, dependsOn == null ? null : new string[dependsOn.Length],
				null, null, bom, FileClassification.None, false);
		}

		public void Dispose()
		{
			Server.Dispose();
			try { Directory.Delete(Local, true); } catch (Exception) { }
		}
	}
}
