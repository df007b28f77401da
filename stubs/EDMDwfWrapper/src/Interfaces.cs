// Stands in for the DWF view/markup ActiveX control's interop interfaces: the control and its event source.
using System.Runtime.InteropServices;

namespace EDMDwfWrapper
{
    public interface IEDMDwfWrapperControl
    {
        string SourceFile { get; set; }
        bool Dirty { get; set; }
        void CreateViewer(bool allowEdit);
        void Save();
    }

    /// <summary>The control's events, as a sink receives them.</summary>
    public interface _IEDMDwfWrapperControlEvents
    {
        void BeginSaveFile(ref string pFileName, out bool bContinue);
        void SaveFileComplete(string fileName);
        void SaveFileFailed(string fileName, int reasonCode);
    }
}
