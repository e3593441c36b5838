/*
 * Marks application shutdown as a telemetry event carrying no data values.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record AppStopEvent() : TelemetryEvent(TelemetryEventType.AppStop)
{
}
