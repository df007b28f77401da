/*
 * Writes a file, watches it, and then appends to it, makes it read-only, makes it writable again
 * and deletes it. The monitor's change and rename handlers print each event it raises.
 */
using System;
using System.IO;
using System.Threading;
using AceMonitor;

// Watches one file as a host would and prints the events that touching it raises.
class Program
{
    static void Main(string[] args)
    {
        string file = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "acemonitor-example.txt");
        File.WriteAllText(file, "first");
        var monitor = new AceSimpleFileMonitor();
        monitor.fileChanged += (f, t) => Console.WriteLine(t + ": " + f);
        monitor.fileRenamed += (f, old) => Console.WriteLine("Renamed: " + old + " -> " + f);
        monitor.addFile(file);
        monitor.startMonitoring();
        // Each pause gives the monitor time to report a step before the next one.
        File.AppendAllText(file, " second"); Thread.Sleep(1500);
        File.SetAttributes(file, FileAttributes.ReadOnly); Thread.Sleep(1500);
        File.SetAttributes(file, FileAttributes.Normal); Thread.Sleep(1500);
        File.Delete(file); Thread.Sleep(1500);
        monitor.stopMonitoring();
    }
}
