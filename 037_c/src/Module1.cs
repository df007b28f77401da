/*
 * Connects native C++ code in this module to the managed Vault client. It declares P/Invoke entry
 * points into the C runtime, ATL, MFC, Win32 and VaultClient.dll, and supplies managed helpers
 * that take pointers to native structures. Module start-up goes through CreateLanguageSupport and
 * Initialize, which keep a failure message in a GC handle at the start of the LanguageSupport
 * block, increment sv, and on failure undo that increment before raising a module-load exception.
 * Exit handling uses 128-byte function-pointer lists, process-exit and domain-unload callbacks
 * guarded by static flags, and paired attach and detach calls to DllMain-style entry points. The
 * other helpers forward sign-in, preference and dialog work to VaultExplorerAppBase.Instance, and
 * free GC handles and native memory found at fixed 32-bit offsets inside native structures.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using System.Windows.Forms;
using AutodeskVaultClient;
using CrtImplementationDetails;
using Preferences;
using VaultFileSystem;
using Wrapper;

internal partial class Module1
{
	/// <summary>
	/// FixedAddressValueType keeps each of these statics at one address, so native code can hold a
	/// pointer to it. This one is the capacity of the app-domain exit list in entries;
	/// _initatexit_app_domain sets it to 32, the number of 4-byte pointers its 128-byte buffer
	/// holds.
	/// </summary>
	[FixedAddressValueType]
	internal static uint __exit_list_size_app_domain;

	/// <summary>
	/// Start of the 128-byte buffer that _initatexit_app_domain allocates with
	/// Marshal.AllocHGlobal.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// Set equal to __onexitbegin_app_domain when the buffer is allocated, so the list holds no
	/// entries at that point.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Set to 1 by the first OnProcessExit call through Interlocked.Exchange; any later call sees 1
	/// and returns without running the exit steps again. ResetProcessExitHandled puts it back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int s_processExitHandled;

	/// <summary>
	/// Like the other Progress.State fields here, this is returned to NotStarted by its matching
	/// Reset method.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress.State s_appDomainProgress;

	/// <summary>
	/// Cleared by ResetInitialized.
	/// </summary>
	[FixedAddressValueType]
	internal static bool s_initialized;

	[FixedAddressValueType]
	internal static Progress.State s_attributeProgress;

	/// <summary>
	/// OnProcessExit does nothing while this is 0; ResetProcessExitRegistered sets it back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int s_processExitRegistered;

	[FixedAddressValueType]
	internal static Progress.State s_vtableProgress;

	[FixedAddressValueType]
	internal static Progress.State s_processProgress;

	[FixedAddressValueType]
	internal static GcRootHandle s_moduleRoot;

	/// <summary>
	/// Every DllImport below sets SetLastError, so the marshaller saves the Win32 error code after
	/// each call and Marshal.GetLastWin32Error can read it. Imports taking a __this pointer use
	/// ThisCall, so that pointer is passed as the native object the member runs on.
	/// SuppressUnmanagedCodeSecurity skips the unmanaged-code permission stack walk on each call.
	/// </summary>
	[DllImport("atl80.dll", EntryPoint = "?GetBuffer@CStringT@ATL@@QBEQADXZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern char* ATL_CStringW_GetBuffer(ATL.CStringData* __this);

	[DllImport("atl80.dll", EntryPoint = "??0CString@ATL@@QAE@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringW* ATL_CStringW__ctor(ATL.CStringW* __this);

	[DllImport("atl80.dll", EntryPoint = "??4CStringT@ATL@@QAEAAV01@ABV01@@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringW* ATL_CStringW__ctor(ATL.CStringW* __this, ATL.CStringW* str);

	[DllImport("atl80.dll", EntryPoint = "??4CStringT@ATL@@QAEAAV01@ABV01@@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringW* ATL_CStringW__ctor(ATL.CStringW* __this, char* lpsz);

	[DllImport("atl80.dll", EntryPoint = "?FreeExtra@CStringT@ATL@@QAEXXZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void ATL_CStringW_FreeExtra(ATL.CStringW* __this);

	[DllImport("atl80.dll", EntryPoint = "??YCStringT@ATL@@QAEAAV01@AAV01@@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringW* ATL_CStringW_op_PlusEqual(ATL.CStringW* __this, ATL.CStringW* str);

	/// <summary>
	/// VaultClient.dll imports with no EntryPoint are bound by the C# method name itself.
	/// </summary>
	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void std_StringBase__dtor(std.StringBase* __this);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern std.wstring* std_wstring__ctor(std.wstring* __this);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void std_wstring__dtor(std.wstring* __this);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern std.wstring* std_wstring_assign(std.wstring* __this, char* text, uint count);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void std_wstring_clear(std.wstring* __this);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern char* std_wstring_c_str(std.wstring* __this);

	/// <summary>
	/// Allocates cb bytes from the msvcr80 native heap; blocks from here are released through the
	/// delete import, as DestroyRestrictionsDialog and DestroyRestrictionsImpl do.
	/// </summary>
	[DllImport("msvcr80.dll", EntryPoint = "operator new", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void* @new(uint cb);

	[DllImport("WtsApi32.dll", EntryPoint = "WTSFreeMemory", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void* LocalFree(void* pMemory);

	[DllImport("msvcr80.dll", EntryPoint = "__CxxQueryExceptionSize", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int __CxxQueryExceptionSize();

	[DllImport("msvcr80.dll", EntryPoint = "__CxxDetectRethrow", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int __CxxDetectRethrow(void* pExcept);

	[DllImport("Kernel32.dll", EntryPoint = "DeleteCriticalSection", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void DeleteCriticalSection(_RTL_CRITICAL_SECTION* _Section);

	/// <summary>
	/// Raises a native C++ exception, described by the throw info, from the object given.
	/// </summary>
	[DllImport("msvcr80.dll", EntryPoint = "_CxxThrowException", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void _CxxThrowException(void* pExceptionObject, _s__ThrowInfo* pThrowInfo);

	[DllImport("MFC80u.dll", EntryPoint = "AfxThrowOleException", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void AfxThrowOleException(int sc);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _com_issue_error(int hr);

	[DllImport("msvcr80.dll", EntryPoint = "__CxxUnregisterExceptionObject", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void __CxxUnregisterExceptionObject(void* pExcept, int bIsBadAllocCaught);

	/// <summary>
	/// Native operator delete from msvcr80; any block passed to it has to come from the same
	/// runtime's heap.
	/// </summary>
	[DllImport("msvcr80.dll", EntryPoint = "operator delete", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void delete(void* ptr);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventWorkspaceDirtied_dtor(CVaultEventWorkspaceDirtied* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentEdit_dtor(CVaultEventDocumentEdit* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentDeactivated_dtor(CVaultEventDocumentDeactivated* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentClosed_dtor(CVaultEventDocumentClosed* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventListenerClear_dtor(CVaultEventListenerClear* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentActivated_dtor(CVaultEventDocumentActivated* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVault_dtor(CVault* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentIdentifierChanged_dtor(CVaultEventDocumentIdentifierChanged* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentOpened_dtor(CVaultEventDocumentOpened* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentSaved_dtor(CVaultEventDocumentSaved* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int AutodeskVaultClient_CBOMInfo_CopyContent(CBOMInfo* __this, BOMRowData* rowData);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultCommand_dtor(CVaultCommand* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentSelect_dtor(CVaultEventDocumentSelect* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void AutodeskVaultClient_CVaultEventDocumentDirtied_dtor(CVaultEventDocumentDirtied* __this);

	[DllImport("msvcr80.dll", EntryPoint = "__CxxExceptionFilter", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int __CxxExceptionFilter(void* ppExcept, void* pType, int adjectives, void* pFrameInfo);

	[DllImport("msvcr80.dll", EntryPoint = "_invalid_parameter", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void msvcr80__invalid_parameter(void* pointer);

	[DllImport("msvcr80.dll", EntryPoint = "_invalid_parameter_noinfo", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _invalid_parameter_noinfo();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern sbyte* Crtl_wcsicmp(char* pStr1);

	[DllImport("MFC80u.dll", EntryPoint = "AfxThrowMemoryException", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void AfxThrowMemoryException();

	[DllImport("msvcr80.dll", EntryPoint = "__CxxRegisterExceptionObject", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int __CxxRegisterExceptionObject(void* pExcept, void* pRN);

	[DllImport("VaultClient.dll", EntryPoint = "??0exception@std@@QAE@ABQBD@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern std.exception* std_exception__ctor_1(std.exception* __this, std.exception* other);

	[DllImport("VaultClient.dll", EntryPoint = "??1exception@std@@UAE@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void std_exception__dtor_0(std.exception* __this);

	[DllImport("VaultClient.dll", EntryPoint = "?CheckExisting@CAtlStringMgr@ATL@@QAEPAU_ATL_STRING_HEAP@2@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static extern bool ATL_CAtlStringMgr_CheckExisting(ATL.CStringData* __this);

	[DllImport("VaultClient.dll", EntryPoint = "??YCStringT@ATL@@QAEAAV01@PB_W@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringW* ATL_CStringW_op_PlusEqual(ATL.CStringW* __this, char* psz);

	[DllImport("VaultClient.dll", EntryPoint = "?Compare@StrComparer@util@@QBEHPB_W1PAW4Progress____MIDL___MIDL_itf_util_0255_0002@@@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int util_StrComparer_Compare(ATL.CStringW* __this, char* str);

	[DllImport("VaultClient.dll", EntryPoint = "?GetLength@CStringT@ATL@@QBEHXZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ATL_CStringW_GetLength(ATL.CStringW* __this, char* str, int start);

	[DllImport("VaultClient.dll", EntryPoint = "?GetString@CStringT@ATL@@QBE?AV12@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern char* ATL_CStringW_GetString(ATL.CStringW* __this);

	[DllImport("VaultClient.dll", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int ATL_CStringW_SetLength(ATL.CStringW* __this, uint length);

	[DllImport("VaultClient.dll", EntryPoint = "??0CStringData@ATL@@QAE@PB_W@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.CStringData* ATL_CStringData__ctor_1(ATL.CStringData* __this, ATL.IAtlStringMgr* pMgr);

	[DllImport("VaultClient.dll", EntryPoint = "??1CStringData@ATL@@QAE@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void ATL_CStringData__dtor_0(ATL.CStringData* __this);

	[DllImport("MFC80u.dll", EntryPoint = "AfxGetModuleState", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern AFX_MODULE_STATE* AfxGetModuleState();

	[DllImport("MFC80u.dll", EntryPoint = "??0AFX_MAINTAIN_STATE2@@QAE@PAVAFX_MODULE_STATE@@@Z", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern AFX_MAINTAIN_STATE2* MFC80u_AFX_MAINTAIN_STATE2__ctor(AFX_MAINTAIN_STATE2* __this, AFX_MODULE_STATE* pNewState);

	[DllImport("USER32.dll", EntryPoint = "LoadIconW", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern HICON__* LoadIconW(HINSTANCE__* hInstance, char* iconName);

	[DllImport("MFC80u.dll", EntryPoint = "AfxDeactivateActCtx", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int AfxDeactivateActCtx(uint dwFlags, uint ulCookie);

	[DllImport("MFC80u.dll", EntryPoint = "AfxGetStringManager", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern ATL.IAtlStringMgr* AfxGetStringManager();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern AFX_MODULE_STATE* AfxGetStaticModuleState();

	[DllImport("VaultClient.dll", EntryPoint = "??0Exception@Proxy@Services@Web@Connectivity@@QAE@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern Connectivity.Web.Services.Unmanaged.Proxy.Exception* ConnectivityWebServicesProxy_Exception__ctor(Connectivity.Web.Services.Unmanaged.Proxy.Exception* __this);

	[DllImport("VaultClient.dll", EntryPoint = "??1Exception@Proxy@Services@Web@Connectivity@@QAE@XZ", SetLastError = true, CallingConvention = CallingConvention.ThisCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void ConnectivityWebServicesProxy_Exception__dtor(Connectivity.Web.Services.Unmanaged.Proxy.Exception* __this);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void System_Windows_Forms_SetException(uint bException, ErrorStatus* pErr, ATL.CStringW* message, ATL.CStringW* title);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void FixFPU();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern HWND__* HtmlHelpW(HWND__* hwndCaller, char* pszFile, uint uCommand, uint dwData);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern void* _getFiberPtrId();

	[DllImport("MSVCR80.dll", EntryPoint = "_amsg_exit", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _amsg_exit(int _UnhandledException);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void __security_init_cookie();

	[DllImport("KERNEL32.dll", EntryPoint = "Sleep", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void Sleep(uint milliseconds);

	[DllImport("VaultClient.dll", EntryPoint = "?OnApplicationUnhandledException@System@System_Windows_Forms@@YAXPAVException@system@@@Z", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void ThrowModuleLoadException(string message, Exception innerException);

	[DllImport("VaultClient.dll", EntryPoint = "?OnApplicationUnhandledException@System@System_Windows_Forms@@YAXABV?$basic_string@_WU?$char_traits@_W@std@@V?$allocator@_W@2@@std@@@Z", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void ThrowModuleLoadException(string message);

	[DllImport("VaultClient.dll", EntryPoint = "?OnCrtStandardAssertionFailure@System@System_Windows_Forms@@YAXXZ", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void OnCrtStandardAssertionFailure();

	[DllImport("VaultClient.dll", EntryPoint = "?ReportDLLThreadException@System@System_Windows_Forms@@YAXPBD0PAXPAX@Z", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void ThrowNestedModuleLoadException(Exception innerException, Exception nestedException);

	[DllImport("VaultClient.dll", EntryPoint = "?ReportDLLEventHandlerThreadException@System@System_Windows_Forms@@YAXP$01$AAVEventArgs@12@@Z", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void RegisterModuleUninitializer(EventHandler handler);

	/// <summary>
	/// Called by DomainUnloadCallback only when sy is set, after which the native start-up state is
	/// reset to uninitialized.
	/// </summary>
	[DllImport("msvcr80.dll", EntryPoint = "_cexit", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _cexit();

	[DllImport("msvcr80.dll", EntryPoint = "__FrameUnwindFilter", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* param0);

	[DllImport("msvcr80.dll", EntryPoint = "terminate", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void terminate();

	/// <summary>
	/// Called by InitPostDllMain with reason 1 (process attach) and by DestroyPostDllMain with
	/// reason 0 (process detach), using the instance handle stored in the PostDllMain block.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int InternalDllMain(HINSTANCE__* hDllHandle, uint dwReason, void* lpreserved);

	/// <summary>
	/// Its nonzero result is what InitPostDllMain stores as the flag that decides whether
	/// InternalDllMain runs at attach and detach.
	/// </summary>
	[DllImport("MFC80u.dll", EntryPoint = "AfxIsModuleDll", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int AfxIsModuleDll();

	[DllImport("MFC80u.dll", EntryPoint = "AfxGetInstanceHandleHelper", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern HINSTANCE__* AfxGetInstanceHandleHelper();

	/// <summary>
	/// Called with reason 1 by InitPostRawDllMain and AttachRawDllMain, and with reason 0 by
	/// DetachRawDllMain; each call passes a null module handle.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public unsafe static extern int RawDllMain(HINSTANCE__* hDllHandle, uint dwReason, void* lpreserved);

	/// <summary>
	/// Reads the GCHandle value held in the first 4 bytes of the root, frees that handle, then
	/// writes 0 so the root no longer names one. FreeGcRoot does the same for a GcRootString.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static void DestroyGcRoot(GcRootObject* root)
	{
		// The handle is kept as a 32-bit int, the same width AllocGcRoot writes, and turned back
		// into a GCHandle through IntPtr.
		GCHandle handle = (GCHandle)new IntPtr(*(int*)root);
		handle.Free();
		*(int*)root = 0;
	}

	/// <summary>
	/// Passes the address of ts to _atexit_m, the same registration call AttachRawDllMain makes for
	/// DetachRawDllMain.
	/// </summary>
	internal unsafe static void RegisterExitHandler()
	{
		_atexit_m(&ts);
	}

	/// <summary>
	/// Forwards the flag unchanged to PrefPrMgr.SetIsPSServer; the U1 marshalling means native
	/// callers pass a one-byte bool.
	/// </summary>
	internal static void SetPSServer([MarshalAs(UnmanagedType.U1)] bool bPSServer)
	{
		PrefPrMgr.SetIsPSServer(bPSServer);
	}

	/// <summary>
	/// Forwards to the shared VaultExplorerAppBase.Instance, so the sign-in notice reaches the
	/// single application object; OnSignOut below does the same for sign-out.
	/// </summary>
	internal static void OnSignIn()
	{
		Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.OnApplicationSignIn();
	}

	internal static void OnSignOut()
	{
		Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.OnApplicationSignOut();
	}

	/// <summary>
	/// Stores the flag in the static ql, replacing any earlier value rather than combining with it.
	/// </summary>
	internal static void SetSupportMultiYesNo([MarshalAs(UnmanagedType.U1)] bool bSupportMultiYesNo)
	{
		ql = bSupportMultiYesNo;
	}

	/// <summary>
	/// Fills the native ErrorStatus layout by byte offset: byte 0 holds Failed, byte 1 is cleared,
	/// byte 2 holds Fatal, and bytes 3 to 7 are left as they were. For example, Failed = true and
	/// Fatal = false give bytes 1, 0, 0.
	/// </summary>
	internal unsafe static ErrorStatus* InitErrorStatus(ErrorStatus* errorStatus, [MarshalAs(UnmanagedType.U1)] bool Failed, [MarshalAs(UnmanagedType.U1)] bool Fatal)
	{
		*(byte*)errorStatus = (Failed ? ((byte)1) : ((byte)0));
		*(byte*)((int)errorStatus + 1) = 0;
		*(byte*)((int)errorStatus + 2) = (Fatal ? ((byte)1) : ((byte)0));
		// The embedded proxy exception object starts at offset 8 and is constructed in place;
		// DestroyErrorStatus must later run its destructor at that same offset, or whatever it
		// owns is not released.
		ConnectivityWebServicesProxy_Exception__ctor((Connectivity.Web.Services.Unmanaged.Proxy.Exception*)((int)errorStatus + 8));
		return errorStatus;
	}

	/// <summary>
	/// Counterpart of InitErrorStatus: runs only the destructor of the exception object at offset
	/// 8, since the three flag bytes own nothing.
	/// </summary>
	internal unsafe static void DestroyErrorStatus(ErrorStatus* errorStatus)
	{
		ConnectivityWebServicesProxy_Exception__dtor((Connectivity.Web.Services.Unmanaged.Proxy.Exception*)((int)errorStatus + 8));
	}

	/// <summary>
	/// Does not write to the preference and returns the same pointer;
	/// DestroyWorkingFolderPreference below likewise has an empty body.
	/// </summary>
	internal unsafe static CWorkingFolderPreference* InitWorkingFolderPreference(CWorkingFolderPreference* preference)
	{
		return preference;
	}

	internal unsafe static void DestroyWorkingFolderPreference(CWorkingFolderPreference* preference)
	{
	}

	/// <summary>
	/// Both accessors read through VaultExplorerAppBase.Instance on every call, so they return
	/// whatever manager and connection the application holds at that moment.
	/// </summary>
	internal static Connectivity.Common.Vault.VaultConnectionManager VaultManager()
	{
		return Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager;
	}

	internal static Connectivity.Common.Vault.VaultConnection Connection()
	{
		return Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.Connection;
	}

	/// <summary>
	/// Calls ui() before reading the connection state, the same call SignIn makes before it touches
	/// the login preferences.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsSignedIn()
	{
		ui();
		return Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.Connection.IsSignedIn();
	}

	/// <summary>
	/// Copies the manager's saved current login into the connection's login preferences, signs in
	/// through the manager, and on success writes the connection's final values back into both the
	/// current and default logins before saving them. On failure nothing is copied back or saved,
	/// and false is returned.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool SignIn(CCommonLoginDialog* dialog)
	{
		// FixFPU and ui() both run before any login preference is read.
		FixFPU();
		ui();
		Connectivity.Common.Vault.LoginPreferences.AppLoginPreference currentLogin = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.LoginPreferences.CurrentLogin;
		Connectivity.Common.Vault.LoginPreferences.DefaultLoginPreference defaultLogin = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.LoginPreferences.DefaultLogin;
		Connectivity.Common.Vault.VaultConnection connection = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.Connection;
		// Only Autologin, LoginAssist, UserName, Server and VaultName go into the connection;
		// Password and Options are not copied, so the connection keeps its own values for those
		// two.
		connection.LoginPreferences.CurrentLogin.Autologin = currentLogin.Autologin;
		connection.LoginPreferences.CurrentLogin.LoginAssist = currentLogin.LoginAssist;
		connection.LoginPreferences.CurrentLogin.UserName = currentLogin.UserName;
		connection.LoginPreferences.CurrentLogin.Server = currentLogin.Server;
		connection.LoginPreferences.CurrentLogin.VaultName = currentLogin.VaultName;
		bool signedIn = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.SignIn(true);
		// The copy back includes Password and Options, so values entered or changed during sign-in
		// replace the stored current login.
		if (signedIn)
		{
			currentLogin.UserName = connection.LoginPreferences.CurrentLogin.UserName;
			currentLogin.Password = connection.LoginPreferences.CurrentLogin.Password;
			currentLogin.LoginAssist = connection.LoginPreferences.CurrentLogin.LoginAssist;
			currentLogin.Server = connection.LoginPreferences.CurrentLogin.Server;
			currentLogin.VaultName = connection.LoginPreferences.CurrentLogin.VaultName;
			currentLogin.Autologin = connection.LoginPreferences.CurrentLogin.Autologin;
			currentLogin.Options = connection.LoginPreferences.CurrentLogin.Options;
			// The default login receives only UserName, Server, VaultName and Options; its
			// password and autologin settings are not touched.
			defaultLogin.UserName = connection.LoginPreferences.CurrentLogin.UserName;
			defaultLogin.Server = connection.LoginPreferences.CurrentLogin.Server;
			defaultLogin.VaultName = connection.LoginPreferences.CurrentLogin.VaultName;
			defaultLogin.Options = connection.LoginPreferences.CurrentLogin.Options;
			// Preferences are saved only on this success path, after both logins are updated, so
			// the saved file never holds a half-updated login from a failed attempt.
			Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.LoginPreferences.Save();
			return signedIn;
		}
		return false;
	}

	/// <summary>
	/// Returns true only when the wrapped option dialog closes with DialogResult.OK; Cancel or any
	/// other result gives false. The three flags are passed straight through to
	/// CWrappedOptionDlg.ShowDialog.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ShowOptionDialog(COptionDialog* dialog, [MarshalAs(UnmanagedType.U1)] bool bSupportPublishDWF, [MarshalAs(UnmanagedType.U1)] bool bSupportDepedency, [MarshalAs(UnmanagedType.U1)] bool bSupportDeleteLocalCopy)
	{
		return DialogResult.OK == CWrappedOptionDlg.ShowDialog(bSupportPublishDWF, bSupportDepedency, bSupportDeleteLocalCopy);
	}

	/// <summary>
	/// The dialog's first 4 bytes hold a pointer to its Impl block, and the Impl block's first 4
	/// bytes hold a GCHandle to the managed side. A null Impl pointer means nothing was created, so
	/// nothing is freed.
	/// </summary>
	internal unsafe static void DestroyRestrictionsDialog(RestrictionsDialog* dialog)
	{
		RestrictionsDialog.Impl* impl = (RestrictionsDialog.Impl*)(*(int*)dialog);
		if (impl != null)
		{
			GCHandle handle = (GCHandle)new IntPtr(*(int*)impl);
			// The handle is freed before the block is deleted, because the handle value lives
			// inside the block and cannot be read once it is gone.
			handle.Free();
			*(int*)impl = 0;
			delete(impl);
		}
	}

	/// <summary>
	/// Same teardown as DestroyRestrictionsDialog, reached through a holder whose first 4 bytes
	/// store the Impl pointer; for an empty holder it does nothing.
	/// </summary>
	internal unsafe static void DestroyRestrictionsImpl(std.ImplAutoPtr* holder)
	{
		RestrictionsDialog.Impl* impl = (RestrictionsDialog.Impl*)(*(int*)holder);
		if (impl != null)
		{
			GCHandle handle = (GCHandle)new IntPtr(*(int*)impl);
			handle.Free();
			*(int*)impl = 0;
			delete(impl);
		}
	}

	/// <summary>
	/// Returns true when __native_dllmain_reason is uint.MaxValue or __native_vcclrit_reason is
	/// anything other than uint.MaxValue. Otherwise it returns false only while the recorded
	/// DllMain reason is process attach (1) or process detach (0); reasons 2 and 3 give true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsNativeStartupSafe()
	{
		if (__native_dllmain_reason == uint.MaxValue)
		{
			return true;
		}
		if (__native_vcclrit_reason != uint.MaxValue)
		{
			return true;
		}
		return __native_dllmain_reason != 1 && __native_dllmain_reason != 0;
	}

	/// <summary>
	/// Does no work besides a GC.KeepAlive call and always reports 0.
	/// </summary>
	internal unsafe static int EmptyDomainCallback(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	/// <summary>
	/// True when vz() holds and ss is false, or when wa() holds, su is false and the native
	/// start-up state is still uninitialized. DomainUnloadCallback clears ss and su and can reset
	/// that state, so after an unload this may report true again.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool NeedsModuleInit()
	{
		return (vz() && !ss) || (wa() && !su && __native_startup_state == __enative_startup_state.__uninitialized);
	}

	/// <summary>
	/// Each Reset method below sets one start-up or exit field back to its initial value (0, false
	/// or NotStarted) and touches nothing else.
	/// </summary>
	internal static void ResetProcessExitRegistered()
	{
		s_processExitRegistered = 0;
	}

	internal static void ResetProcessExitHandled()
	{
		s_processExitHandled = 0;
	}

	internal static void ResetInitialized()
	{
		s_initialized = false;
	}

	internal static void ResetVtableProgress()
	{
		s_vtableProgress = Progress.State.NotStarted;
	}

	internal static void ResetAttributeProgress()
	{
		s_attributeProgress = Progress.State.NotStarted;
	}

	internal static void ResetProcessProgress()
	{
		s_processProgress = Progress.State.NotStarted;
	}

	internal static void ResetAppDomainProgress()
	{
		s_appDomainProgress = Progress.State.NotStarted;
	}

	/// <summary>
	/// Stores the stage message in the GC root before calling wc(), so if wc() throws, a later read
	/// of the root through GetGcRootString names this stage.
	/// </summary>
	internal unsafe static void InitializeDefaultAppDomain(LanguageSupport* languageSupport)
	{
		SetGcRootString((GcRootString*)languageSupport, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		wc();
	}

	/// <summary>
	/// Records the stage message first, then registers OnProcessExit as an EventHandler through the
	/// RegisterModuleUninitializer import.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static void RegisterUnloadEvents(LanguageSupport* languageSupport)
	{
		SetGcRootString((GcRootString*)languageSupport, "The C++ module failed to load during registration for the unload events.\n");
		RegisterModuleUninitializer(new EventHandler(OnProcessExit));
	}

	/// <summary>
	/// Wraps _app_exit_callback so CleanupOnFailure has a named call to make.
	/// </summary>
	internal static void CallAppExitCallback()
	{
		_app_exit_callback();
	}

	/// <summary>
	/// Runs _exit_callback, then clears ss. If sy is set it also runs the C runtime's _cexit, puts
	/// the native start-up state back to uninitialized and clears sy. su is cleared in every case,
	/// and the result is always 0.
	/// </summary>
	internal unsafe static int DomainUnloadCallback(void* cookie)
	{
		_exit_callback();
		ss = false;
		if (sy)
		{
			_cexit();
			__native_startup_state = __enative_startup_state.__uninitialized;
			sy = false;
		}
		su = false;
		return 0;
	}

	/// <summary>
	/// PrePrepareMethod and the reliability contract let the runtime prepare this handler ahead of
	/// time so it can run inside a constrained execution region during shutdown.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[PrePrepareMethod]
	internal static void OnProcessExit(object source, EventArgs arguments)
	{
		// Runs only when process exit was registered and this is the first call to swap
		// s_processExitHandled from 0 to 1.
		if (s_processExitRegistered != 0 && Interlocked.Exchange(ref s_processExitHandled, 1) == 0)
		{
			// sv is decremented once per handled exit; only the call that brings it to 0 goes on
			// to wt(). For example, with sv at 2 the first handled call leaves 1 and skips wt(),
			// and a second call from another count holder reaches 0 and runs it.
			bool lastDomain = Interlocked.Decrement(ref sv) == 0;
			_app_exit_callback();
			if (lastDomain)
			{
				wt();
			}
		}
	}

	/// <summary>
	/// Undoes the increment that Initialize made: decrements sv, runs the app-exit callback, and
	/// calls wt() if the count reached 0. If cleanup itself throws, the new exception is reported
	/// together with the original failure through ThrowNestedModuleLoadException.
	/// </summary>
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal unsafe static void CleanupOnFailure(LanguageSupport* languageSupport, Exception innerException)
	{
		try
		{
			bool lastDomain = Interlocked.Decrement(ref sv) == 0;
			CallAppExitCallback();
			if (lastDomain)
			{
				wt();
			}
		}
		catch (Exception ex)
		{
			ThrowNestedModuleLoadException(innerException, ex);
		}
		catch
		{
			ThrowNestedModuleLoadException(innerException, null);
		}
	}

	/// <summary>
	/// Sets the general failure message, increments sv, then runs wq with the LanguageSupport
	/// block. CreateLanguageSupport must have been called first so the GC root exists for the
	/// message.
	/// </summary>
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal unsafe static void Initialize(LanguageSupport* languageSupport)
	{
		bool incremented = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetGcRootString((GcRootString*)languageSupport, "The C++ module failed to load.\n");
			// The empty try with the increment in its finally block keeps a thread abort from
			// landing between Interlocked.Increment and setting incremented, so the flag always
			// matches whether sv was raised.
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref sv);
				incremented = true;
			}
			wq(languageSupport);
		}
		catch (Exception ex)
		{
			// Cleanup runs only when the increment happened; otherwise decrementing sv would push
			// the count below what was added.
			if (incremented)
			{
				CleanupOnFailure(languageSupport, ex);
			}
			// The message comes from the GC root at the time of failure, so it is whichever stage
			// message was stored last, not necessarily the general one set above.
			ThrowModuleLoadException(GetGcRootString((GcRootString*)languageSupport), ex);
		}
		catch
		{
			if (incremented)
			{
				CleanupOnFailure(languageSupport, null);
			}
			ThrowModuleLoadException(GetGcRootString((GcRootString*)languageSupport), (Exception)null);
		}
	}

	/// <summary>
	/// Allocates the GC handle that the first 4 bytes of the LanguageSupport block hold;
	/// SetGcRootString and GetGcRootString rely on this having run. DestroyLanguageSupport frees
	/// it.
	/// </summary>
	internal unsafe static LanguageSupport* CreateLanguageSupport(LanguageSupport* languageSupport)
	{
		AllocGcRoot((GcRootString*)languageSupport);
		return languageSupport;
	}

	internal unsafe static void DestroyLanguageSupport(LanguageSupport* languageSupport)
	{
		FreeGcRoot((GcRootString*)languageSupport);
	}

	/// <summary>
	/// GCHandle.Alloc(null) creates a normal handle with no target yet; its value is truncated to a
	/// 32-bit int and written into the first 4 bytes of the root.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static GcRootString* AllocGcRoot(GcRootString* root)
	{
		IntPtr handle = (IntPtr)GCHandle.Alloc(null);
		*(int*)root = (int)handle.ToPointer();
		return root;
	}

	/// <summary>
	/// Frees the handle named by the root and zeroes the slot; SetGcRootString and GetGcRootString
	/// need a live handle, so they must not be used on the root after this.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static void FreeGcRoot(GcRootString* root)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)root);
		handle.Free();
		*(int*)root = 0;
	}

	/// <summary>
	/// Replaces the handle's target in place, so the same handle keeps the newest string alive; the
	/// old string is simply dropped.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static GcRootString* SetGcRootString(GcRootString* root, string value)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)root);
		handle.Target = value;
		return root;
	}

	/// <summary>
	/// Returns null if no string has been set since AllocGcRoot, because the handle was created
	/// with a null target.
	/// </summary>
	internal unsafe static string GetGcRootString(GcRootString* root)
	{
		return (string)((GCHandle)new IntPtr(*(int*)root)).Target;
	}

	/// <summary>
	/// Passes the address of xg to _atexit_m_appdomain.
	/// </summary>
	internal unsafe static void RegisterAppDomainExit()
	{
		_atexit_m_appdomain(&xg);
	}

	/// <summary>
	/// Calls xd() only when xe() is false, then asks xe() again, so the result reflects the state
	/// after the attempt rather than before it.
	/// </summary>
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool EnsureInitialized()
	{
		if (!xe())
		{
			xd();
		}
		return xe();
	}

	/// <summary>
	/// Returns 1 and sets up an exit list only when EnsureInitialized succeeds; otherwise it
	/// allocates nothing and returns 0.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static int _initatexit_m()
	{
		bool initialized = EnsureInitialized();
		int result = 0;
		if (initialized)
		{
			// 128 bytes hold 32 entries of 4 bytes, the pointer width used throughout this code.
			// tg and tf both point at the start and te is 32, the same arrangement
			// _initatexit_app_domain makes for the app-domain list.
			IntPtr buffer = Marshal.AllocHGlobal(128);
			tg = (delegate*<void>*)buffer.ToPointer();
			tf = tg;
			te = 32u;
			result = 1;
		}
		return result;
	}

	/// <summary>
	/// Unlike _initatexit_m, this returns 1 whether or not EnsureInitialized succeeds; the buffer
	/// and the three app-domain fields are set only when it does.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static int _initatexit_app_domain()
	{
		if (EnsureInitialized())
		{
			IntPtr buffer = Marshal.AllocHGlobal(128);
			__onexitbegin_app_domain = (delegate*<void>*)buffer.ToPointer();
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32u;
		}
		return 1;
	}

	/// <summary>
	/// Reads the 32-bit value stored in the root; 0 gives null, anything else is turned into a
	/// GCHandle and returned boxed as a ValueType, so callers must unbox it before use.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static ValueType GetHandle(GcRootHandle* root)
	{
		uint value = (uint)(*(int*)root);
		if (value != 0u)
		{
			IntPtr intPtr = new IntPtr(value);
			return (ValueType)GCHandle.FromIntPtr(intPtr);
		}
		return null;
	}

	/// <summary>
	/// Uses the type ThisModule to locate the module this code lives in.
	/// </summary>
	[DebuggerStepThrough]
	internal static ModuleHandle GetThisModuleHandle()
	{
		return typeof(ThisModule).Module.ModuleHandle;
	}

	/// <summary>
	/// Treats the pointer's value as a metadata method token, resolves it against this module and
	/// returns the native entry point of that method. The value is narrowed to int before
	/// resolution.
	/// </summary>
	[DebuggerStepThrough]
	internal unsafe static delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
	{
		ModuleHandle moduleHandle = GetThisModuleHandle();
		RuntimeMethodHandle methodHandle = moduleHandle.ResolveMethodHandle((int)(void*)methodToken);
		IntPtr functionPointer = methodHandle.GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}

	/// <summary>
	/// Stores AfxIsModuleDll's result at offset 0 and the instance handle at offset 4, then, if the
	/// flag is nonzero, calls InternalDllMain with reason 1 (process attach). DestroyPostDllMain
	/// reads both fields back.
	/// </summary>
	internal unsafe static PostDllMain* InitPostDllMain(PostDllMain* postDllMain)
	{
		*(int*)postDllMain = 0;
		*(int*)postDllMain = AfxIsModuleDll();
		HINSTANCE__* instance = AfxGetInstanceHandleHelper();
		*(int*)((int)postDllMain + 4) = (int)instance;
		if (*(int*)postDllMain != 0)
		{
			InternalDllMain(instance, 1u, null);
		}
		return postDllMain;
	}

	/// <summary>
	/// Runs the process-detach call (reason 0) only if InitPostDllMain stored a nonzero flag, using
	/// the instance handle it saved at offset 4.
	/// </summary>
	internal unsafe static void DestroyPostDllMain(PostDllMain* postDllMain)
	{
		if (*(int*)postDllMain != 0)
		{
			InternalDllMain((HINSTANCE__*)(*(int*)((int)postDllMain + 4)), 0u, null);
		}
	}

	/// <summary>
	/// Calls RawDllMain with reason 1 and a null handle, and returns the block unchanged without
	/// writing to it.
	/// </summary>
	internal unsafe static PostRawDllMain* InitPostRawDllMain(PostRawDllMain* postRawDllMain)
	{
		RawDllMain(null, 1u, null);
		return postRawDllMain;
	}

	/// <summary>
	/// Makes the same attach call as InitPostRawDllMain, then passes DetachRawDllMain to _atexit_m
	/// so the matching reason-0 call is registered.
	/// </summary>
	internal unsafe static void AttachRawDllMain()
	{
		RawDllMain(null, 1u, null);
		_atexit_m(&DetachRawDllMain);
	}

	/// <summary>
	/// Reason 0 is process detach, mirroring the attach call made by AttachRawDllMain and
	/// InitPostRawDllMain.
	/// </summary>
	internal unsafe static void DetachRawDllMain()
	{
		RawDllMain(null, 0u, null);
	}
}
