/*
 * Runs the registration tool as a separate mono process and checks its exit code and combined
 * output. With its native libraries it registers three libraries in a fixed order and unregisters
 * them. With no argument it prints usage. When a library is absent or its entry point fails, the
 * run fails and registration stops at that library.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

// 035 run as a user runs it: `mono RegisterInventorAddIn.exe /register` beside its native libraries.
public class RegisterInventorAddInTests
{
    /// <summary>
    /// Four levels up from the test's base directory, then into the tool's Debug build output.
    /// </summary>
    private static readonly string s_bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
        "..", "..", "..", "..", "035_part", "bin", "Debug"));

    private static int Run(string dir, string args, out string output)
    {
        ProcessStartInfo start = new ProcessStartInfo("mono", "RegisterInventorAddIn.exe " + args)
        {
            WorkingDirectory = dir,
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardError = true,
        };
        using (Process p = Process.Start(start))
        {
            // Standard output is read to its end before standard error, and the two are returned
            // joined in that order.
            output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
            p.WaitForExit();
            return p.ExitCode;
        }
    }

    [Fact]
    public void RegistersAndUnregistersTheThreeLibrariesInOrder()
    {
        string output;
        Assert.Equal(0, Run(s_bin, "/register", out output));
        // The line order proves the registration order: InventorVault, IVComponent, then
        // TSVaultLib.
        Assert.Contains("InventorVault: DllRegisterServer\nIVComponent: DllRegisterServer\nTSVaultLib: DllRegisterServer\n", output);
        Assert.Contains("Registered RegisterInventorAddIn {DB59141E-ED84-4211-A87D-31E2A8D91B22}", output);

        Assert.Equal(0, Run(s_bin, "/unregister", out output));
        Assert.Contains("TSVaultLib: DllUnregisterServer", output);
        Assert.Contains("Unregistered RegisterInventorAddIn", output);
    }

    [Fact]
    public void NoArgumentOrAMissingLibraryIsReported()
    {
        string output;
        // With no argument the tool exits with 2 and prints its usage.
        Assert.Equal(2, Run(s_bin, "", out output));
        Assert.Contains("Usage", output);

        // Copied without its native libraries: the first call fails and nothing is registered.
        string dir = Path.Combine(Path.GetTempPath(), "reg-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        try
        {
            // Only the tool and its managed registration library are copied, so none of the three
            // native libraries is present.
            foreach (string f in new[] { "RegisterInventorAddIn.exe", "InventorRegistration.dll" })
                File.Copy(Path.Combine(s_bin, f), Path.Combine(dir, f));
            Assert.Equal(1, Run(dir, "/register", out output));
            Assert.Contains("Registration of RegisterInventorAddIn failed", output);
            Assert.DoesNotContain("DllRegisterServer", output);
        }
        finally
        {
            Directory.Delete(dir, true);
        }
    }

    [Fact]
    public void ALibraryWhoseRegistrationFailsIsReported()
    {
        // IVComponent's entry point returns E_FAIL: the run fails and TSVaultLib is not registered.
        string dir = Path.Combine(Path.GetTempPath(), "reg-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        try
        {
            foreach (string f in new[] { "RegisterInventorAddIn.exe", "InventorRegistration.dll", "libInventorVault.so", "libTSVaultLib.so" })
                File.Copy(Path.Combine(s_bin, f), Path.Combine(dir, f));
            // A one-line C source whose DllRegisterServer returns the failure code is built with
            // gcc into libIVComponent.so beside the copied libraries.
            File.WriteAllText(Path.Combine(dir, "fail.c"), "int DllRegisterServer(void) { return (int)0x80004005; }\n");
            using (Process gcc = Process.Start(new ProcessStartInfo("gcc", "-shared -fPIC -o libIVComponent.so fail.c") { WorkingDirectory = dir, UseShellExecute = false }))
                gcc.WaitForExit();

            string output;
            Assert.Equal(1, Run(dir, "/register", out output));
            // InventorVault, first in order, is still registered before the failing library stops
            // the run.
            Assert.Contains("InventorVault: DllRegisterServer", output);
            Assert.Contains("Registration of RegisterInventorAddIn failed", output);
            Assert.DoesNotContain("TSVaultLib: DllRegisterServer", output);
        }
        finally
        {
            Directory.Delete(dir, true);
        }
    }
}
