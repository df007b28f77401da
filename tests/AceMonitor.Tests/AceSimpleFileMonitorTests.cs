/*
 * Checks AceSimpleFileMonitor against real files in a fresh temp folder. Once monitoring starts,
 * writing a registered file raises fileChanged, and a sibling file raises nothing. After
 * removeFile, further writes raise nothing. Events are collected under a lock because fileChanged
 * may be raised on another thread.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using AceMonitor;
using Xunit;

namespace AceMonitor.Tests
{
    public class AceSimpleFileMonitorTests
    {
        /// <summary>
        /// Polls every 100 ms up to 200 times, about 20 seconds, then checks once more so the
        /// result reflects the final state.
        /// </summary>
        static bool WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 200 && !condition(); i++) Thread.Sleep(100);
            return condition();
        }

        [Fact]
        public void ReportsChangeOfWatchedFileAndStopsAfterRemove()
        {
            // A folder and names with capitals: watched as given, reported in lower case.
            string dir = Path.Combine(Path.GetTempPath(), "AceMonitor " + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "Watched.TXT");
            string other = Path.Combine(dir, "Other.TXT");
            File.WriteAllText(file, "a");
            File.WriteAllText(other, "a");
            var events = new List<string>();
            var monitor = new AceSimpleFileMonitor();
            monitor.fileChanged += (f, t) => { lock (events) events.Add(t + " " + Path.GetFileName(f)); };
            try
            {
                Assert.True(monitor.addFile(file));
                Assert.False(monitor.addFile("noext"));
                monitor.startMonitoring();
                File.AppendAllText(other, "b");
                File.AppendAllText(file, "b");
                Assert.True(WaitFor(() => { lock (events) return events.Contains("Changed watched.txt"); }));
                lock (events) Assert.DoesNotContain(events, e => e.EndsWith("other.txt"));

                Assert.True(monitor.removeFile(file));
                // The pause lets events from earlier writes arrive before the list is cleared.
                Thread.Sleep(500);
                lock (events) events.Clear();
                File.AppendAllText(file, "c");
                // A quiet window of two seconds in which any late event would still be caught.
                Thread.Sleep(2000);
                lock (events) Assert.Empty(events);
            }
            finally
            {
                monitor.stopMonitoring();
                Directory.Delete(dir, true);
            }
        }
    }
}
