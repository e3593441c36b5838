/*
 * The other halves of the HTTP sinks (their client, endpoint, shared hash code and state), and
 * TelemetrySinkHttpSc, the one sink TelemetrySvc.SinksSetupHttpSc adds: it hands each event to the
 * legacy and the signed sink, each made only when its gateway setting is given.
 */
using System.Net;

namespace Util.Telemetry;

internal sealed partial class LegacyTelemetrySink
{
    private static readonly int _staticHashCode;
    private readonly HttpClient _httpClient;
    private bool _disposed;
}

internal sealed partial class ApiGeteway2TelemetrySink
{
    private static readonly int _staticHashCode;
    private readonly Uri _endpoint;
    private readonly HttpClient _httpClient;
    private readonly HashSet<HttpStatusCode> _failedCodes;
    private bool _disposed;
}

/// <summary>Sends events to the HTTP gateways that are configured in TelemetrySettings.</summary>
public sealed class TelemetrySinkHttpSc : ITelemetrySink
{
    private readonly List<TelemetrySink> _sinks = [];

    public TelemetrySinkHttpSc()
    {
        if (!string.IsNullOrWhiteSpace(TelemetrySettings.TEL_API_GATEWAY))
            _sinks.Add(new LegacyTelemetrySink());
        if (!string.IsNullOrWhiteSpace(TelemetrySettings.TEL_API2_GATEWAY) && !string.IsNullOrEmpty(TelemetrySettings.TEL_API2_SIGNINGKEY))
            _sinks.Add(new ApiGeteway2TelemetrySink());
    }

    /// <summary>The key every instance is stored under in TelemetrySvc.</summary>
    public static int GetSinkHashCode() => HashCode.Combine(typeof(TelemetrySinkHttpSc));

    public void Send(TelemetryEvent item)
    {
        foreach (var sink in _sinks)
            sink.Send(item);
    }

    public override int GetHashCode() => GetSinkHashCode();

    public override bool Equals(object? obj) => obj is TelemetrySinkHttpSc;

    public async ValueTask DisposeAsync()
    {
        foreach (var sink in _sinks)
            await sink.DisposeAsync();
        _sinks.Clear();
    }
}
