/*
 * Bridges .NET events to a COM connection point. The constructor stores the COM object as a
 * connection point container, and the first handler added to any of the three events lazily looks
 * up the connection point and creates the sink list that all three events share. Each add advises
 * a new sink helper that holds one delegate and the cookie that Advise returns. Each remove finds
 * the first helper whose delegate for that event equals the handler, unadvises it by that cookie
 * and drops it. When a removal empties the list, the connection point is released and both fields
 * go back to null, so a later add runs Init again; every add and remove locks on the instance.
 */
namespace EDMDwfWrapper {
    using System.Runtime.InteropServices;
    
    internal sealed partial class _IEDMDwfWrapperControlEvents_EventProvider : _IEDMDwfWrapperControlEvents_Event, System.IDisposable {
        
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one sink helper per added handler across all three events; it is null until Init
        /// runs and again after the last helper is removed.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null before the first add and after the last remove; the add accessors test it to decide
        /// whether to call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Asks the container for the connection point of the event interface whose ID is built
        /// from the byte array below, then starts an empty helper list. It is called only from the
        /// add accessors, under the lock, when no connection point is held.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Guid tmp = new System.Guid(new byte[] {
                        137,
                        254,
                        241,
                        218,
                        190,
                        62,
                        194,
                        70,
                        162,
                        94,
                        210,
                        32,
                        43,
                        137,
                        145,
                        207});
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out pCP);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(pCP));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        public event _IEDMDwfWrapperControlEvents_BeginSaveFileEventHandler BeginSaveFile {
            add {
                lock (this) {
                    if ((m_ConnectionPoint == null)) {
                        Init();
                    }
                    // Every handler gets its own sink and its own Advise cookie, so adding the
                    // same delegate twice creates two sinks and needs two removes to undo.
                    _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = new _IEDMDwfWrapperControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    // The cookie is kept on the helper because Unadvise needs it to detach that
                    // exact sink later.
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_BeginSaveFileDelegate = value;
                    m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove {
                lock (this) {
                    // A remove before any add, or after everything has been removed, finds a null
                    // list and does nothing.
                    if ((m_aEventSinkHelpers != null)) {
                        int helperCount = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < helperCount)) {
                            do  {
                                _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = ((_IEDMDwfWrapperControlEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Only the BeginSaveFile delegate is compared, so helpers created
                                // for the other two events are skipped even if they hold an equal
                                // delegate; a handler that was never added matches nothing and the
                                // call returns quietly.
                                if ((((eventSinkHelper.m_BeginSaveFileDelegate != null) 
                                            && eventSinkHelper.m_BeginSaveFileDelegate.Equals(value)) 
                                            == true)) {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // helperCount was read before RemoveAt, so a value of 1 means
                                    // the list is now empty. With one BeginSaveFile and one
                                    // SaveFileComplete handler, removing either leaves one helper
                                    // and keeps the connection point.
                                    if ((helperCount <= 1)) {
                                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                    }
                                    // Only the first matching helper is removed per call, which
                                    // pairs one remove with one earlier add.
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < helperCount));
                        }
                    }
                }
            }
        }

        public event _IEDMDwfWrapperControlEvents_SaveFileCompleteEventHandler SaveFileComplete {
            add {
                lock (this) {
                    if ((m_ConnectionPoint == null)) {
                        Init();
                    }
                    _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = new _IEDMDwfWrapperControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    // Only this event's delegate field is set on the helper; the helper's other
                    // delegate fields are never assigned here.
                    eventSinkHelper.m_SaveFileCompleteDelegate = value;
                    m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((m_aEventSinkHelpers != null)) {
                        int helperCount = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < helperCount)) {
                            do  {
                                _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = ((_IEDMDwfWrapperControlEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Matches on the SaveFileComplete field alone, while the teardown
                                // below works on the same connection point and list that the other
                                // two events use.
                                if ((((eventSinkHelper.m_SaveFileCompleteDelegate != null) 
                                            && eventSinkHelper.m_SaveFileCompleteDelegate.Equals(value)) 
                                            == true)) {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    if ((helperCount <= 1)) {
                                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                    }
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < helperCount));
                        }
                    }
                }
            }
        }

        public event _IEDMDwfWrapperControlEvents_SaveFileFailedEventHandler SaveFileFailed {
            add {
                lock (this) {
                    if ((m_ConnectionPoint == null)) {
                        Init();
                    }
                    _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = new _IEDMDwfWrapperControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    // Same pattern as the other add accessors, with only the SaveFileFailed
                    // delegate set on the new helper.
                    eventSinkHelper.m_SaveFileFailedDelegate = value;
                    m_aEventSinkHelpers.Add(eventSinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((m_aEventSinkHelpers != null)) {
                        int helperCount = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < helperCount)) {
                            do  {
                                _IEDMDwfWrapperControlEvents_SinkHelper eventSinkHelper = ((_IEDMDwfWrapperControlEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if ((((eventSinkHelper.m_SaveFileFailedDelegate != null) 
                                            && eventSinkHelper.m_SaveFileFailedDelegate.Equals(value)) 
                                            == true)) {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                    // Removing the last SaveFileFailed handler releases the shared
                                    // connection point only if no helpers for any event remain.
                                    if ((helperCount <= 1)) {
                                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                    }
                                    break;
                                }
                                index = (index + 1);
                            }
                            while ((index < helperCount));
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// The argument is cast without a check, so an object that doesn't implement
        /// IConnectionPointContainer throws InvalidCastException here; no connection point is
        /// looked up until the first add.
        /// </summary>
        public _IEDMDwfWrapperControlEvents_EventProvider(object container) {
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Calls this class's Finalize method directly, then tells the garbage collector not to run
        /// the finalizer for this instance.
        /// </summary>
        public void Dispose() {
            Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
