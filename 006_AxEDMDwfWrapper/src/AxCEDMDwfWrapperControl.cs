/*
 * Hosts a COM (ActiveX) control, identified by its class id, as a Windows Forms control. It
 * exposes the control's two properties and two methods and passes its save events on to .NET
 * subscribers. AxHost drives the order of calls. AttachInterfaces stores the hosted object in ocx,
 * CreateSink connects an event multicaster to the control's event interface, and DetachSink
 * disconnects it. Every property and method forwards to ocx and throws
 * InvalidActiveXStateException while ocx is null. Incoming events reach subscribers through the
 * internal Raise methods.
 */
namespace AxEDMDwfWrapper
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;


    [DesignTimeVisible(true), DefaultEvent("BeginSaveFile"), AxHost.ClsidAttribute("{b7f50b98-35d6-477d-ae62-96db77703f10}")]
    public class AxCEDMDwfWrapperControl : AxHost
    { 
        /// <summary>
        /// Only AttachInterfaces sets this field. It stays null until then, or if the cast there
        /// fails, and every member checks for that null.
        /// </summary>
        private EDMDwfWrapper.IEDMDwfWrapperControl ocx = null;

        /// <summary>
        /// Created in CreateSink with a reference to this control, and kept here for as long as the
        /// connection lasts.
        /// </summary>
        private AxCEDMDwfWrapperControlEventMulticaster eventMulticaster = null;

        /// <summary>
        /// The event connection made in CreateSink. DetachSink calls Disconnect on it to stop event
        /// delivery.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// AxHost uses this class id to create the native control.
        /// </summary>
        public AxCEDMDwfWrapperControl() : 
                base("b7f50b98-35d6-477d-ae62-96db77703f10")
        {
        }
        /// <summary>
        /// Each accessor reports its own access kind, PropertyGet or PropertySet, in the exception
        /// it throws before the control is attached.
        /// </summary>
        [DispId(1), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string SourceFile
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("SourceFile", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SourceFile;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("SourceFile", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SourceFile = value;
            }
        }

        [DispId(3), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool Dirty
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Dirty", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Dirty;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Dirty", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Dirty = value;
            }
        }

        #region ----- Delegates registration -----
        /// <summary>
        /// The backing delegate for the public event. RaiseOnBeginSaveFile reads it directly.
        /// </summary>
        private event _IEDMDwfWrapperControlEvents_BeginSaveFileEventHandler _delegateBeginSaveFile;

        public event _IEDMDwfWrapperControlEvents_BeginSaveFileEventHandler BeginSaveFile
        {
            // Synchronized makes add and remove lock on this instance, so handlers added or
            // removed at the same time on different threads are not lost.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._delegateBeginSaveFile += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._delegateBeginSaveFile -= value;
            }
        }

        private event _IEDMDwfWrapperControlEvents_SaveFileCompleteEventHandler _delegateSaveFileComplete;

        public event _IEDMDwfWrapperControlEvents_SaveFileCompleteEventHandler SaveFileComplete
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._delegateSaveFileComplete += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._delegateSaveFileComplete -= value;
            }
        }

        private event _IEDMDwfWrapperControlEvents_SaveFileFailedEventHandler _delegateSaveFileFailed;

        public event _IEDMDwfWrapperControlEvents_SaveFileFailedEventHandler SaveFileFailed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._delegateSaveFileFailed += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._delegateSaveFileFailed -= value;
            }
        }
        #endregion

        /// <summary>
        /// Passes allowEdit to the native control unchanged.
        /// </summary>
        public virtual void CreateViewer(bool allowEdit)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("CreateViewer", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.CreateViewer(allowEdit);
        }

        public virtual void Save()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("Save", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Save();
        }
     
        /// <summary>
        /// This reads this.ocx, so it relies on AttachInterfaces having run first. Any exception is
        /// caught and ignored, which leaves the cookie unset, and the control then raises no
        /// events.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                eventMulticaster = new AxCEDMDwfWrapperControlEventMulticaster(this);
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, eventMulticaster, typeof(EDMDwfWrapper._IEDMDwfWrapperControlEvents));
            }
            catch (Exception)
            {
            }
   
        }
  
        protected override void DetachSink()
        {
            try
            {
                // If CreateSink failed, cookie is null and this call throws. The empty catch
                // absorbs that too.
                this.cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }
  
        protected override void AttachInterfaces()
        {
            try
            {
                // The explicit cast throws if the hosted object does not implement the interface.
                // The catch then leaves ocx null, so later members throw
                // InvalidActiveXStateException.
                this.ocx = ((EDMDwfWrapper.IEDMDwfWrapperControl)(this.GetOcx()));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// This is internal so the event sink can raise the public event. The null check skips the
        /// call when no handler is subscribed.
        /// </summary>
        internal void RaiseOnBeginSaveFile(object sender, _IEDMDwfWrapperControlEvents_BeginSaveFileEvent e)
        {
            if (_delegateBeginSaveFile != null) _delegateBeginSaveFile((object)sender, (_IEDMDwfWrapperControlEvents_BeginSaveFileEvent)e);
        }

        internal void RaiseOnSaveFileComplete(object sender, _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent e)
        {
            if (_delegateSaveFileComplete != null) _delegateSaveFileComplete((object)sender, (_IEDMDwfWrapperControlEvents_SaveFileCompleteEvent)e);
        }

        internal void RaiseOnSaveFileFailed(object sender, _IEDMDwfWrapperControlEvents_SaveFileFailedEvent e)
        {
            if (_delegateSaveFileFailed != null) _delegateSaveFileFailed((object)sender, (_IEDMDwfWrapperControlEvents_SaveFileFailedEvent)e);
        }
    }
    
    /// <summary>
    /// Event data for BeginSaveFile. The constructor sets only pFileName. bContinue is a public
    /// field that a handler can write, and it starts as false.
    /// </summary>
    public class _IEDMDwfWrapperControlEvents_BeginSaveFileEvent
    {
    public string pFileName;
    public bool bContinue;
    public _IEDMDwfWrapperControlEvents_BeginSaveFileEvent(string pFileName)
    { this.pFileName = pFileName; }
    }

    /// <summary>
    /// Carries the file name and the integer reasonCode, passed through exactly as given to the
    /// constructor.
    /// </summary>
    public class _IEDMDwfWrapperControlEvents_SaveFileFailedEvent
    {
    public string fileName;
    public int  reasonCode;
    public _IEDMDwfWrapperControlEvents_SaveFileFailedEvent(string fileName, int  reasonCode)
    { this.fileName = fileName; this.reasonCode = reasonCode; }
    }

    /// <summary>
    /// Every handler receives the sender and the event object that the Raise methods pass on
    /// without change.
    /// </summary>
    public delegate void _IEDMDwfWrapperControlEvents_BeginSaveFileEventHandler(object sender, _IEDMDwfWrapperControlEvents_BeginSaveFileEvent e);
    public delegate void _IEDMDwfWrapperControlEvents_SaveFileCompleteEventHandler(object sender, _IEDMDwfWrapperControlEvents_SaveFileCompleteEvent e);
    public delegate void _IEDMDwfWrapperControlEvents_SaveFileFailedEventHandler(object sender, _IEDMDwfWrapperControlEvents_SaveFileFailedEvent e); 
}
