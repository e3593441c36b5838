/*
 * Records a change to the telemetry setting, storing the new enabled state.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record TelemetryChangeEvent : TelemetryEvent
{
    public TelemetryChangeEvent(bool isEnabled) : base(TelemetryEventType.TelemetryChangedEvent)
    {
        Data.Add("IsEnabled", TelemetryHelper.ToJsonValue(isEnabled));
    }
}
