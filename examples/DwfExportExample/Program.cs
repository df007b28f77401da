using System;
using DWFGenerator.DWFLibrary;

// Publishes models to DWF as a publishing job would: Init starts the host, each "model dest" pair is
// exported (the project file, if given first, is made active), Exit quits the host.
// Usage: DwfExportExample.exe [project.ipj] model.ipt out.dwf [drawing.idw out2.dwf ...]
class Program
{
    static int Main(string[] args)
    {
        int first = args.Length % 2;
        string project = first == 1 ? args[0] : null;
        DWFPublisher publisher = new DWFPublisher();
        Console.WriteLine("Init: " + publisher.Init());
        for (int i = first; i + 1 < args.Length; i += 2)
            Console.WriteLine("ExportDWF " + args[i] + " -> " + args[i + 1] + ": " + publisher.ExportDWF(project, args[i], args[i + 1]));
        Console.WriteLine("Exit: " + publisher.Exit());
        return 0;
    }
}
