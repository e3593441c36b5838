#pragma warning disable 1591

namespace EpsonFP2 {
    
    
    // The handler type of the control's FPError event; __EpsonFPControl_SinkHelper passes both
    // arguments on by reference as the control raised them.
    public delegate void __EpsonFPControl_FPErrorEventHandler(ref short a, ref int b);
}
#pragma warning restore 1591
