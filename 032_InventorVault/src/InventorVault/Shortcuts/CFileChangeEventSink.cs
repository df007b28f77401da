/*
 * Forwards file-system change events to Module1, ignoring the sender and the event arguments.
 */
using System.IO;

namespace InventorVault.Shortcuts {

internal class CFileChangeEventSink
{
    // Methods
    public unsafe void OnChanged(object pSender, FileSystemEventArgs pEventArgs)
    {
        Module1.cly(Module1.clt());
    }


}
}
