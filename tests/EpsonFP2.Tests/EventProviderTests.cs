/*
 * Checks the FPError event provider against EpsonFPControl: handlers added with add_FPError get
 * the values passed to RaiseFPError, and remove_FPError detaches only the handler it is given.
 * Removing the last handler, or disposing, unadvises the sinks before the connection-point release
 * fails. Each test records that failure instead of letting it escape, then raises the event again
 * to show that no handler still runs.
 */
using EpsonFP2;
using Xunit;

namespace EpsonFP2.Tests;

// The event provider subscribes handlers to FPError through the printer control's connection point;
// the stand-in control under stubs/ plays the printer. Marshal.ReleaseComObject, which the provider
// calls when it lets the connection point go, needs Windows COM: on Linux it throws
// PlatformNotSupportedException for any argument, on Windows ArgumentException for a managed object.
public class EventProviderTests
{
    /// <summary>
    /// Both release tests compare against this type, so they pass on Windows and on Linux.
    /// </summary>
    private static Type ReleaseComObjectFailure =>
        OperatingSystem.IsWindows() ? typeof(ArgumentException) : typeof(PlatformNotSupportedException);

    /// <summary>
    /// RaiseFPError takes its arguments by ref, so literals are first copied into these parameters
    /// and then passed on.
    /// </summary>
    private static void Raise(EpsonFPControl control, short a, int b) => control.RaiseFPError(ref a, ref b);

    [Fact]
    public void AddFPError_HandlerReceivesTheErrorTheControlRaises()
    {
        var control = new EpsonFPControl();
        var provider = new __EpsonFPControl_EventProvider(control);
        (short, int)? received = null;
        // received stays null unless the handler runs, so a missing call fails the equality check
        // below.
        provider.add_FPError((ref short a, ref int b) => received = (a, b));

        Raise(control, 12, 3456);

        Assert.Equal(((short)12, 3456), received);
    }

    [Fact]
    public void TwoHandlers_BothReceive_RemovingOneLeavesTheOther()
    {
        var control = new EpsonFPControl();
        var provider = new __EpsonFPControl_EventProvider(control);
        var first = new List<short>();
        var second = new List<short>();
        // The delegate is kept in a variable so that the same delegate can be passed to
        // remove_FPError later.
        __EpsonFPControl_FPErrorEventHandler firstHandler = (ref short a, ref int b) => first.Add(a);
        provider.add_FPError(firstHandler);
        provider.add_FPError((ref short a, ref int b) => second.Add(a));

        Raise(control, 1, 0);
        provider.remove_FPError(firstHandler);
        // Raised after the removal: first keeps only 1, while second gets both 1 and 2.
        Raise(control, 2, 0);

        Assert.Equal(new short[] { 1 }, first);
        Assert.Equal(new short[] { 1, 2 }, second);
    }

    [Fact]
    public void RemoveFPError_LastHandler_UnadvisesItThenReleasesTheConnectionPoint()
    {
        var control = new EpsonFPControl();
        var provider = new __EpsonFPControl_EventProvider(control);
        int calls = 0;
        __EpsonFPControl_FPErrorEventHandler handler = (ref short a, ref int b) => calls++;
        provider.add_FPError(handler);

        // Had the sink stayed advised, the raise below would increment calls, so calls == 0 shows
        // the unadvise happened before the release threw.
        var failure = Record.Exception(() => provider.remove_FPError(handler));
        Raise(control, 5, 0);

        Assert.IsType(ReleaseComObjectFailure, failure);
        Assert.Equal(0, calls);
    }

    [Fact]
    public void Dispose_UnadvisesEverySinkThenReleasesTheConnectionPoint()
    {
        var control = new EpsonFPControl();
        var provider = new __EpsonFPControl_EventProvider(control);
        int calls = 0;
        provider.add_FPError((ref short a, ref int b) => calls++);
        provider.add_FPError((ref short a, ref int b) => calls++);

        // Both sinks must be unadvised before the release throws; otherwise the raise would leave
        // calls at 1 or 2.
        var failure = Record.Exception(provider.Dispose);
        Raise(control, 5, 0);

        Assert.IsType(ReleaseComObjectFailure, failure);
        Assert.Equal(0, calls);
    }
}
