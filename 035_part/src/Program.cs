/*
 * Supplies an add-in's registration details and COM self-registration steps to a shared
 * registration helper. Main passes the command-line arguments and a new instance to
 * Utils.DoAddInRegistration and returns its result. Register and Unregister call three native
 * libraries in a fixed order.
 */
using System;
using System.Reflection;
using InventorRegistration;

internal class InventorAddInRegInfo : IAddInRegistrationInfo
{
    /// <summary>
    /// Each import binds a native library's standard COM self-registration export, which returns an
    /// HRESULT.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("InventorVault.dll", EntryPoint = "DllRegisterServer")]
    internal static extern int Register_InventorAddInDLL();
    [System.Runtime.InteropServices.DllImport("IVComponent.dll", EntryPoint = "DllRegisterServer")]
    internal static extern int Register_IVComponentDLL();
    [System.Runtime.InteropServices.DllImport("TSVaultLib.dll", EntryPoint = "DllRegisterServer")]
    internal static extern int Register_TSVaultLibDLL();

    [System.Runtime.InteropServices.DllImport("InventorVault.dll", EntryPoint = "DllUnregisterServer")]
    internal static extern int Unregister_InventorAddInDLL();
    [System.Runtime.InteropServices.DllImport("IVComponent.dll", EntryPoint = "DllUnregisterServer")]
    internal static extern int Unregister_IVComponentDLL();
    [System.Runtime.InteropServices.DllImport("TSVaultLib.dll", EntryPoint = "DllUnregisterServer")]
    internal static extern int Unregister_TSVaultLibDLL();

    private string m_guidStr = "{DB59141E-ED84-4211-A87D-31E2A8D91B22}";

    public string GuidString
        => m_guidStr;

    private string m_descriptiveName = "RegisterInventorAddIn";

    public string DescriptiveName
        => m_descriptiveName;

    /// <summary>
    /// Resolved once, when the instance is created.
    /// </summary>
    private string m_executablePath = Assembly.GetExecutingAssembly().Location;

    public string ExecutablePath
        => m_executablePath;

    /// <summary>
    /// A single rule: any version since "12..".
    /// </summary>
    private VersionSupportRule[] m_supportedVersions = new VersionSupportRule[]
    {
        new VersionSupportRule(VersionSupportType.AnyVersionsSince, "12.."),
    };

    public VersionSupportRule[] SupportedVersions
        => m_supportedVersions;

    private string[] m_dotNetAssemblies = new string[] { };

    public void Register()
    {
        // ThrowExceptionForHR throws on a failure HRESULT, so a failure stops the sequence and
        // leaves the libraries already registered in place.
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Register_InventorAddInDLL());
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Register_IVComponentDLL());
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Register_TSVaultLibDLL());
    }

    public void Unregister()
    {
        // Uses the same order as Register, not the reverse, and stops at the first failure.
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Unregister_InventorAddInDLL());
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Unregister_IVComponentDLL());
        System.Runtime.InteropServices.Marshal.ThrowExceptionForHR(Unregister_TSVaultLibDLL());
    }

    /// <summary>
    /// Runs the main thread in a single-threaded COM apartment.
    /// </summary>
    [STAThread]
    public static int Main(string[] args)
    {
        // The helper's result becomes the process exit code.
        return Utils.DoAddInRegistration(args, new InventorAddInRegInfo());
    }
}
