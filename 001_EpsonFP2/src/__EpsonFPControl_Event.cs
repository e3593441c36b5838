#pragma warning disable 1591

namespace EpsonFP2 {
    
    
    // The control's events as .NET events; __EpsonFPControl_EventProvider serves them through the
    // control's connection point.
    public interface __EpsonFPControl_Event {
        
        event __EpsonFPControl_FPErrorEventHandler FPError;
    }
}
#pragma warning restore 1591
