// Example: the CAD add-in's dialogs of 007 as the add-in shows them. After signing in it shows the
// product view of a vault folder's files (ProductViewDlg over a ProductDataModel; the component
// chosen with Open is printed), then the scan details of a folder check-in (FileScanDetailDlg).
//   AutoCADFormsExample --server 127.0.0.1:8280 --vault Vault --user Administrator [--password pw]
//                       [--folder $/path] [--auto] [--shots DIR]
using System;
using System.Windows.Forms;
using Connectivity.Application.VaultBase;
using Connectivity.AutoCAD.Forms;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Framework;

internal static class Program
{
	[STAThread]
	private static int Main(string[] args)
	{
		string server = "127.0.0.1:8280", vault = "Vault", user = "Administrator", password = "", folderPath = "$", shots = null;
		bool auto = false;
		for (int i = 0; i < args.Length; i++)
		{
			switch (args[i])
			{
				case "--server": server = args[++i]; break;
				case "--vault": vault = args[++i]; break;
				case "--user": user = args[++i]; break;
				case "--password": password = args[++i]; break;
				case "--folder": folderPath = args[++i]; break;
				case "--shots": shots = args[++i]; break;
				case "--auto": auto = true; break;
			}
		}
		VaultExplorerAppBase.Initialize();
		if (!VaultExplorerAppBase.Instance.VaultManager.SignIn(user, password, vault, server, false, !auto))
		{
			Console.Error.WriteLine("Sign-in refused.");
			return 1;
		}
		Connectivity.Services.Document.Folder folder = Connectivity.Explorer.Document.Folders.GetFolderByPath(folderPath);
		ProductDataModel model = new ProductDataModel(folder);
		int roots = 0;
		foreach (ProductComponent component in model.RootComponents)
		{
			Console.WriteLine("product: " + component.Name);
			roots++;
		}
		Console.WriteLine(roots + " product(s) in " + folderPath);

		using (ProductViewDlg dialog = new ProductViewDlg(model, folderPath))
		{
			if (auto)
			{
				DialogDriver driver = new DialogDriver(shots);
				driver.Then(f => driver.Shot("productview")).Then(f => f.Close());
				driver.Start();
			}
			dialog.ShowDialog();
			Console.WriteLine("chosen file: " + dialog.GetSelectedFile());
		}

		using (FileScanDetailDlg scan = new FileScanDetailDlg())
		{
			foreach (Connectivity.Services.Document.FileVersion version in Connectivity.Explorer.Document.Folders.GetLatestFileVersions(new[] { folder }, Connectivity.Services.Document.File.Attributes.None)[0])
				scan.AppendMessageText(version.Name + (version.File.CheckedOut ? ": checked out" : ": checked in, version " + version.VersionNumber));
			scan.FileScanDetailIndexChanged += delegate { Console.WriteLine("detail " + scan.FileScanDetailSelectedIndex); };
			if (auto)
			{
				DialogDriver driver = new DialogDriver(shots);
				driver.Then(f => driver.Shot("filescan")).Then(f => ((Button)f.AcceptButton).PerformClick());
				driver.Start();
			}
			Console.WriteLine("scan dialog: " + scan.ShowDialog());
		}
		VaultExplorerAppBase.Instance.VaultManager.Connection.SignOut();
		return 0;
	}
}
