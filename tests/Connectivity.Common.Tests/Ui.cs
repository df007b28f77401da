using System;
using System.IO;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Runs dialog code on its own UI thread and gives each test an empty preferences folder.
/// </summary>
public static class Ui
{
    /// <summary>
    /// Points the user's application data folder (where the preference files are kept) at a new
    /// empty folder and returns it.
    /// </summary>
    public static string FreshPreferencesFolder()
    {
        string dir = Path.Combine(Path.GetTempPath(), "prefs" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir);
        return dir;
    }

    public static void Run(Action action)
    {
        Exception failure = null;
        Thread thread = new Thread(() =>
        {
            try { action(); }
            catch (Exception ex) { failure = ex; }
        });
        thread.SetApartmentState(ApartmentState.STA);
        thread.IsBackground = true;
        thread.Start();
        Assert.True(thread.Join(TimeSpan.FromSeconds(60)), "the dialog did not close");
        if (failure != null)
            throw new Exception("UI thread failed", failure);
    }
}
