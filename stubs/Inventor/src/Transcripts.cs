// Stands in for the 3D CAD host's transcript side of documents and contexts: a change processor's callbacks
// take them as parameters, so they must be types that marshal (the transcript helper passes none: null).
using System.Runtime.InteropServices;

namespace Inventor
{
    [StructLayout(LayoutKind.Sequential)]
    public partial class _Document
    {
    }

    [StructLayout(LayoutKind.Sequential)]
    public partial class NameValueMap
    {
    }
}
