/*
 * Turns callbacks from the wrapped control's event interface into .NET events on the hosting
 * control. Each callback puts its arguments into an event object and passes it to a Raise method
 * on the parent control. For BeginSaveFile, handlers may change the file name and the continue
 * flag, and those values go back to the caller through ref and out.
 */
namespace AxEDMDwfWrapper
{


    /// <summary>
    ///Support class for the _IEDMDwfWrapperControlEvents_Event multicaster
    ///</summary>
    public class _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent
    {
        
        public string fileName;
        
        public _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent(string fileName)
        {
            this.fileName = fileName;
        }
    }
    
    /// <summary>
    ///Event sink that forwards the _IEDMDwfWrapperControlEvents connection point to the hosting control.
    ///</summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxCEDMDwfWrapperControlEventMulticaster : EDMDwfWrapper._IEDMDwfWrapperControlEvents
    {
        
        /// <summary>
        /// Set once by the constructor; every callback raises its event through this control, so it
        /// must not be null.
        /// </summary>
        private AxCEDMDwfWrapperControl parent;
        
        public AxCEDMDwfWrapperControlEventMulticaster(AxCEDMDwfWrapperControl parent)
        {
            this.parent = parent;
        }


        /// <summary>
        ///Method for the _IEDMDwfWrapperControlEvents_BeginSaveFileEventHandler
        ///</summary>
        public virtual void BeginSaveFile(ref string pFileName, out bool bContinue)
        {
            _IEDMDwfWrapperControlEvents_BeginSaveFileEvent e = new _IEDMDwfWrapperControlEvents_BeginSaveFileEvent(pFileName);
            parent.RaiseOnBeginSaveFile(parent, e);
            // Read back after raising so that changes made by handlers reach the caller.
            pFileName = e.pFileName;
            bContinue = e.bContinue;
        }

        /// <summary>
        ///Method for the _IEDMDwfWrapperControlEvents_SaveFileComplete
        ///</summary>
        public virtual void SaveFileComplete(string fileName)
        {
            _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent e = new _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent(fileName);
            parent.RaiseOnSaveFileComplete(parent, e);
        }

        /// <summary>
        ///Method for the _IEDMDwfWrapperControlEvents_SaveFileFailedEventHandler
        ///</summary>
        public virtual void SaveFileFailed(string fileName, int reasonCode)
        {
            // The reason code is passed on unchanged.
            _IEDMDwfWrapperControlEvents_SaveFileFailedEvent e = new _IEDMDwfWrapperControlEvents_SaveFileFailedEvent(fileName, reasonCode);
            parent.RaiseOnSaveFileFailed(parent, e);
        }
    }
}
