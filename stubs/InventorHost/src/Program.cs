// Stands in for the 3D CAD host program's start: InventorHost.exe [add-in.dll ...] ["/pf<project.ipj>"] [file ...],
// then commands on stdin (piped input also answers the dialogs).
using System;
using System.Collections.Generic;
using System.IO;

namespace InventorHost
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            // The host's "last run" entry: where the client's edit finds the host to start.
            using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\Autodesk\Inventor\Current Version"))
                key.SetValue("Executable", typeof(Program).Assembly.Location);
            // INVENTORHOST_LOG names a file the output goes to instead of the console (a host the client starts).
            string log = Environment.GetEnvironmentVariable("INVENTORHOST_LOG");
            TextWriter output = string.IsNullOrEmpty(log) ? Console.Out : new StreamWriter(log, true) { AutoFlush = true };
            Host host = new Host(output);
            if (Console.IsInputRedirected)
                new DialogAnswers(Console.In, output);
            string project = null;
            List<string> files = new List<string>();
            foreach (string path in args)
            {
                if (path.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
                {
                    if (host.Load(path) == 0)
                        output.WriteLine("no add-in in " + path);
                }
                else if (path.StartsWith("/pf", StringComparison.OrdinalIgnoreCase))
                    project = path.Substring(3);
                else
                    files.Add(path);
            }
            try
            {
                if (project != null)
                {
                    host.Application.FileLocations.FileLocationsFile = project;
                    output.WriteLine("project " + project);
                }
                foreach (string file in files)
                    output.WriteLine("opened " + host.Application.Documents.Open(file, true).FullFileName);
            }
            catch (Exception e)
            {
                output.WriteLine("error: " + e.Message);
            }
            string line;
            while ((line = Console.ReadLine()) != null && host.Run(line))
            {
            }
            host.Unload();
            host.Application.Quit();
            output.Flush();
            return 0;
        }
    }
}
