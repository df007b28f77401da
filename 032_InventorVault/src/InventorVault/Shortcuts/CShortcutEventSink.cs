using System;
using System.IO;
using System.Runtime.InteropServices;
using Connectivity.Explorer.Framework;

namespace InventorVault.Shortcuts {

internal class CShortcutEventSink : IDisposable
{
    // Fields
    private unsafe CSelectVaultFileDialog* m_pParentDlg;

    // Methods
    public unsafe CShortcutEventSink(CSelectVaultFileDialog* pParentDlg)
    {
        this.m_pParentDlg = pParentDlg;
    }

    public void OnShortcutExternalChanged()
    {
        // Reset runs before Load, so the externally changed shortcuts are read into a reset
        // manager.
        ExplorerApp.ShortcutMgr.Reset(false);
        ExplorerApp.ShortcutMgr.Load();
    }

    /// <summary>
    /// Hooked to the shortcut control's SelectShortcut. The selection goes to the owning
    /// native dialog, whose part is out of the build.
    /// </summary>
    public void OnSelectShortcut(Connectivity.Explorer.Framework.ShortcutMgr.Shortcut shortcut)
    {
    }

    // IDisposable overrides
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
    }

    public void Dispose()
    {
        this.Dispose(true);
        // Finalization is skipped once the sink has been disposed explicitly.
        GC.SuppressFinalize(this);
    }
}

}
