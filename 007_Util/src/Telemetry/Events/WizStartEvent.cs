/*
 * Marks the wizard starting, storing the given type as ProjectType.
 */
namespace Util.Telemetry.Events;

public record WizStartEvent : TelemetryEvent
{
    public WizStartEvent(string type) : base(TelemetryEventType.WizStart)
    {
        Data.Add("ProjectType", type);
    }
}
