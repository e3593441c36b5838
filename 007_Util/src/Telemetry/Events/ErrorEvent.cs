/*
 * Builds error events from either a message or an exception; the exception form chains to the
 * message form, which records Process, ErrorMessage, then any extra pairs.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record ErrorEvent : TelemetryEvent
{
    public ErrorEvent(TelemetryEventType eventType, string errorMessage, string process = null, params (string key, string value)[] data) : base(eventType)
    {
        Data.AddRange(("Process", process), ("ErrorMessage", errorMessage));
        Data.AddRange(data);
    }

    public ErrorEvent(TelemetryEventType eventType, Exception ex = null, string process = null, params (string key, string value)[] data) 
        : this(eventType, ex?.ToReport(false), process, data)
    {
        // Stack is added after all other keys; with no exception, both ErrorMessage and Stack are
        // null.
        Data.Add("Stack", ex?.StackTrace);
    }
}
