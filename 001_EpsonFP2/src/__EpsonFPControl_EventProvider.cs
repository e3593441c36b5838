#pragma warning disable 1591

namespace EpsonFP2 {
    
    
    // The other half of the event provider: the control's connection point and the advised sinks,
    // and the cleanup that Dispose runs.
    internal sealed partial class __EpsonFPControl_EventProvider : __EpsonFPControl_Event {
        
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        private global::System.Collections.ArrayList m_aEventSinkHelpers;
        
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        // The interface's event is served by add_FPError and remove_FPError, whose names a plain
        // event would take, so it is implemented explicitly.
        event __EpsonFPControl_FPErrorEventHandler __EpsonFPControl_Event.FPError {
            add {
                this.add_FPError(value);
            }
            remove {
                this.remove_FPError(value);
            }
        }
        
        // A method, not a destructor, so that Dispose can call it: unadvises every sink and
        // releases the connection point, as remove_FPError does for the last handler.
        public void Finalize() {
            lock (this) {
                if ((this.m_ConnectionPoint != null)) {
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        __EpsonFPControl_SinkHelper helper = ((__EpsonFPControl_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    this.m_aEventSinkHelpers.Clear();
                    global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                    this.m_aEventSinkHelpers = null;
                }
            }
        }
    }
}
#pragma warning restore 1591
