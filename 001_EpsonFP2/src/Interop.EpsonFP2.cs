/*
 * Turns COM connection-point callbacks from a control into calls on .NET FPError delegates. Each
 * added handler gets its own sink object, which is advised on the connection point and kept in a
 * list along with the cookie that Advise returns. The sink passes the FPError call on to its
 * delegate. The connection point is looked up lazily on the first add and released when the last
 * sink is removed, so a later add looks it up again. Adding and removing both lock on the provider
 * instance.
 */
#pragma warning disable 1591

namespace EpsonFP2 {
    
    
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class __EpsonFPControl_SinkHelper {
        
        /// <summary>
        /// Both ref arguments go straight to the delegate, so values the handler writes reach this
        /// method's caller; with no delegate set, the call does nothing.
        /// </summary>
        public void FPError(ref short a, ref int b) {
            if ((this.m_FPErrorDelegate != null)) {
                this.m_FPErrorDelegate(ref a, ref b);
            }
        }
		
		internal __EpsonFPControl_SinkHelper() {
            m_dwCookie = 0;
            m_FPErrorDelegate = null;
        }

        /// <summary>
        /// Unadvise needs this cookie from Advise to detach the sink.
        /// </summary>
        internal int m_dwCookie;
        internal __EpsonFPControl_FPErrorEventHandler m_FPErrorDelegate;
    }

    internal sealed partial class __EpsonFPControl_EventProvider : global::System.IDisposable {

        private void Init() {
            global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
            // Interface identifier of the event interface whose connection point is requested.
            global::System.Guid CLSID_EventSink = new System.Guid(0x3114DFF4, 0xAE2A, 0x483E, 0xB4, 0x87, 0x67, 0x35, 0xFE, 0xBE, 0x94, 0x59);
            m_ConnectionPointContainer.FindConnectionPoint(ref CLSID_EventSink, out tempConnectionPoint);
            m_ConnectionPoint = ((global::System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tempConnectionPoint));
            m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }
        
        public void add_FPError(__EpsonFPControl_FPErrorEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                __EpsonFPControl_SinkHelper helper = new __EpsonFPControl_SinkHelper();
                int eventCookie = 0;
                // The sink is advised before its delegate is set, so an event arriving in between
                // finds a null delegate and is ignored.
                this.m_ConnectionPoint.Advise(helper, out eventCookie);
                helper.m_dwCookie = eventCookie;
                helper.m_FPErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        public void remove_FPError(__EpsonFPControl_FPErrorEventHandler handler) {
            lock (this) {
                if ((this.m_aEventSinkHelpers != null)) {
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        __EpsonFPControl_SinkHelper helper = ((__EpsonFPControl_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only the first matching sink is removed, so a handler added twice needs
                        // two removes.
                        if (((helper.m_FPErrorDelegate != null) 
                                    && helper.m_FPErrorDelegate.Equals(handler))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // len was counted before the removal, so len 1 means the list is now
                            // empty; clearing both fields makes the next add call Init again.
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }
		
		/// <summary>
		/// The cast throws InvalidCastException if the container lacks IConnectionPointContainer.
		/// </summary>
		public __EpsonFPControl_EventProvider(object container) {
            this.m_ConnectionPointContainer = ((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
		
		public void Dispose() {
            this.Finalize();
            global::System.GC.SuppressFinalize(this);
        }
    }
}
#pragma warning restore 1591
