/*
 * Wraps a native library's sign-in, sign-out and add exports for managed callers, and passes
 * per-file progress reports on to the CInventorVault singleton. CBUComponentAPI fetches that
 * singleton before each native sign-in or sign-out, and releases it only after the native sign-out
 * returns. CIVComponentAPI separately holds a login flag and a raw pointer that callers set or
 * read.
 */
using System.Runtime.InteropServices;
using Microsoft.Win32;
using Connectivity.Web.Services.Unmanaged.Proxy;
using Connectivity.Services.Document;
using System.Security.Cryptography ;
using VDF = Autodesk.Connectivity.WebServices ;

using ADSK = Autodesk.Connectivity.WebServices;
using ADSKProxy = Autodesk.Connectivity.WebServices.Unmanaged.Proxy;

public class CIVComponentAPI
{
    #region Class declarations

    private unsafe void* m_pMyInventorVault;

    /// <summary>
    /// Changed only through SetUserLoggedIn; nothing in this class sets it from a sign-in result.
    /// </summary>
    private bool m_bIsUserLoggedIn;

    public void SetUserLoggedIn(bool bIsUserLoggedIn)
    {
        m_bIsUserLoggedIn = bIsUserLoggedIn;
    }

    public bool IsUserLoggedIn()
    {
        return m_bIsUserLoggedIn;
    }

    unsafe public void* GetInventorVault()
    {
        return m_pMyInventorVault;
    }

    #endregion // Class declarations

}

public class CBUComponentAPI
{
    /// <summary>
    /// The Unicode charset and char* parameters mean strings go across as raw UTF-16 pointers,
    /// which must stay valid for the whole call; U1 reads the native bool as one byte.
    /// </summary>
    [DllImport("IVComponentd.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
    [return: MarshalAs(UnmanagedType.U1)]
    unsafe static extern bool BUCSignIn( char *strUsername , char *strPassword , char *strServer , char *strVault);

    [DllImport("IVComponentd.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
    [return: MarshalAs(UnmanagedType.U1)]
    unsafe static extern bool BUCSignOut(   );

    [DllImport("IVComponentd.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
    [return: MarshalAs(UnmanagedType.U1)]
    unsafe static extern bool BUCAdd( char* strFileName , char* strClassName , void* ptr );

    /// <summary>
    /// Static with pointer parameters, so it can be called without an instance; the status from
    /// SetProgressStatus is returned unchanged.
    /// </summary>
    unsafe public static int ReportFileProgress(char* strFileName, double dPercentage, int errCode, int iterationId)
    {
        int iResult = CInventorVault.GetInstance().SetProgressStatus(strFileName, dPercentage, errCode, iterationId);
        return iResult;
    }

    unsafe public bool SignIn( char *strUsername , char *strPassword , char *strServer , char *strVault)
    {
        // The instance is not used here; the call only makes sure GetInstance has run before the
        // native sign-in.
        CInventorVault pTemp = CInventorVault.GetInstance();
        bool bResult = BUCSignIn(strUsername, strPassword, strServer, strVault) ;
        return bResult;
    }

    unsafe public bool SignOut()
    {
        CInventorVault pTemp = CInventorVault.GetInstance();
        // The native sign-out runs while the singleton still exists, and ReleaseInstance follows
        // even when BUCSignOut returns false.
        bool bResult = BUCSignOut() ;
        CInventorVault.ReleaseInstance();
        return bResult ;
    }
}
