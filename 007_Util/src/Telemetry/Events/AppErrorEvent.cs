/*
 * Application errors and crashes as telemetry events (TelemetryEventType.AppError / AppCrash),
 * from an exception or a message, as ErrorEvent records them.
 */
namespace Util.Telemetry.Events;

public record AppErrorEvent : ErrorEvent
{
    public AppErrorEvent(Exception ex, string process = null, params (string key, string value)[] data)
        : base(TelemetryEventType.AppError, ex, process, data) { }

    public AppErrorEvent(string errorMessage, string process = null, params (string key, string value)[] data)
        : base(TelemetryEventType.AppError, errorMessage, process, data) { }
}

public record AppCrashEvent : ErrorEvent
{
    public AppCrashEvent(Exception ex, string process = null, params (string key, string value)[] data)
        : base(TelemetryEventType.AppCrash, ex, process, data) { }
}
