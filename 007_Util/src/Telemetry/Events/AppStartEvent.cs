/*
 * Marks application start as a telemetry event carrying no data values (sent by the programs'
 * start-up: 004's AppBootstrap, 003's AppInitializer).
 */
namespace Util.Telemetry.Events;

public record AppStartEvent() : TelemetryEvent(TelemetryEventType.AppStart)
{
}
