/*
 * Runs the client's edit command on an assembly held in the vault and checks both sides of it. The
 * vault side is that the file ends up checked out. The local side is that the 3D CAD host is
 * launched with the project file and then the assembly. The test points the registry's host entry
 * at a test host and sends that host's log to a new folder through INVENTORHOST_LOG. It signs in,
 * adds the two files and runs the handler. Afterwards it undoes the checkout, kills the host and
 * clears the registry and environment settings.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Connectivity.Explorer;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using Microsoft.Win32;
using Xunit;
using File = System.IO.File;
using Folders = Connectivity.Explorer.Document.Folders;
using Vault = Connectivity.Tests.Vault;

// 014's edit as the client runs it, with the 3D CAD host stand-in registered as the host last run
// (the entry its start leaves): the file is checked out and the host started with the project file
// and the file (its output goes to the file INVENTORHOST_LOG names).
[Collection("Vault")]
public class InventorEditTests
{
	private readonly Vault m_vault;

	public InventorEditTests(Vault vault)
	{
		m_vault = vault;
	}

	[Fact]
	public void Edit_checks_an_assembly_out_and_starts_the_host_with_its_project_file_and_the_assembly()
	{
		string host = typeof(InventorHost.Host).Assembly.Location;
		using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Autodesk\Inventor\Current Version"))
			key.SetValue("Executable", host);
		// A new folder per run, so the polling below never sees a log left by an earlier run.
		string log = Path.Combine(Handlers.NewFolder(), "host.log");
		Environment.SetEnvironmentVariable("INVENTORHOST_LOG", log);
		try
		{
			// Messages the client shows while this runs are collected and answered, and the run
			// must raise none.
			var messages = Handlers.RunAnsweringMessages(() =>
			{
				ExplorerStart start = Handlers.Start();
				Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
				string local = Handlers.NewFolder();
				// Downloads from the vault land under this root, so the checked-out files are
				// expected in local/Edit.
				CurrentWorkingFolder.Instance.Root = local;
				Folder folder = m_vault.NewFolder("Edit");
				Add(folder, "Designs.ipj", "<Project />");
				Add(folder, "Frame.iam", "<Model />");
				FileVersion frame = Latest(folder, "Frame.iam");
				// The first handler the client lists for the edit command on this file name.
				IEditExtensionHandler handler = (IEditExtensionHandler)Handlers.For("document.edit", frame.Name)[0];
				Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.EditExtensionHandler>(handler);
				EditCommandHelper helper = new EditCommandHelper(frame, folder);
				try
				{
					handler.OnExecute(helper);
					Assert.True(Latest(folder, "Frame.iam").File.CheckedOut);
					string dir = Path.Combine(local, "Edit");
					// Polls at most 600 times at 100 ms, about 60 seconds, until the host has
					// logged the opened assembly.
					for (int i = 0; i < 600 && !(File.Exists(log) && File.ReadAllText(log).Contains("opened ")); i++)
						Thread.Sleep(100);
					// The project file must be logged before the assembly, and both are read from
					// the working folder.
					Assert.Equal("project " + Path.Combine(dir, "Designs.ipj") + "\nopened " + Path.Combine(dir, "Frame.iam") + "\n", File.ReadAllText(log));
				}
				finally
				{
					// Leaves the vault file not checked out even when an assertion above failed.
					helper.UndoCheckoutEditFile();
					// The started host reads commands from the test's input: stopped here.
					foreach (Process p in Process.GetProcesses())
					{
						// Finds the host by its full path in each process's /proc command line,
						// and a process with no such entry gives an empty string.
						string cmd = File.Exists("/proc/" + p.Id + "/cmdline") ? File.ReadAllText("/proc/" + p.Id + "/cmdline") : "";
						if (cmd.Contains(host))
							p.Kill();
					}
				}
			});
			Assert.Empty(messages);
		}
		finally
		{
			Environment.SetEnvironmentVariable("INVENTORHOST_LOG", null);
			// Passing false means no exception is thrown if the key is already gone.
			Registry.CurrentUser.DeleteSubKeyTree(@"Software\Autodesk\Inventor\Current Version", false);
		}
	}

	private void Add(Folder folder, string name, string text)
	{
		// The file is added with no dependencies.
		m_vault.Service.FolderServices.AddFile(folder, m_vault.Write(name, text), "added", null, null,
			null, null, null, Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.None, false);
	}

	private static FileVersion Latest(Folder folder, string name)
	{
		// One folder is asked for, so element 0 is that folder's list of latest versions, and the
		// name must match exactly or null is returned.
		foreach (FileVersion version in Folders.GetLatestFileVersions(new[] { folder }, Connectivity.Services.Document.File.Attributes.None)[0])
		{
			if (version.Name == name)
				return version;
		}
		return null;
	}
}
