/*
 * Sinks receive telemetry events through Send and are compared by equality and disposed
 * asynchronously.
 */
namespace Util.Telemetry;

public interface ITelemetrySink : IEquatable<object>, IAsyncDisposable
{
    public void Send(TelemetryEvent item);
}
