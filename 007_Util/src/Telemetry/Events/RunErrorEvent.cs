/*
 * Both constructors forward to ErrorEvent with the RunError type, one taking an exception and the
 * other a message string.
 */
namespace Util.Telemetry.Events;

public record RunErrorEvent : ErrorEvent
{
    public RunErrorEvent(Exception ex = null, string process = null, params (string key, string value)[] data) 
        : base(TelemetryEventType.RunError, ex, process, data)
    {
    }

    public RunErrorEvent(string errorMessage, string process = null, params (string key, string value)[] data) 
        : base(TelemetryEventType.RunError, errorMessage, process, data)
    {
    }
}
