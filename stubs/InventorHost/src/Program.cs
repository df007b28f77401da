// Stands in for the 3D CAD host program's start: InventorHost.exe [add-in.dll ...], then commands on stdin
// (piped input also answers the dialogs).
using System;

namespace InventorHost
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            Host host = new Host(Console.Out);
            if (Console.IsInputRedirected)
                new DialogAnswers(Console.In, Console.Out);
            foreach (string path in args)
                if (host.Load(path) == 0)
                    Console.WriteLine("no add-in in " + path);
            string line;
            while ((line = Console.ReadLine()) != null && host.Run(line))
            {
            }
            host.Unload();
            host.Application.Quit();
            return 0;
        }
    }
}
