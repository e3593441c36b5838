/*
 * Writes each event as one JSON line to standard output. The sink needs no setup, so it marks
 * itself initialized at once, which lets the base ingestion loop start.
 */
using System.Text.Json;
using Util.Json;

namespace Util.Telemetry.Sinks;


public class TelemetrySinkConsole : TelemetrySink
{
    public TelemetrySinkConsole()
    {
        IsInitialized = true;
    }

    private bool _disposed;

    protected override async Task<bool> ProcessEvent(TelemetryEvent item)
    {
        var message = JsonSerializer.Serialize(item, IToReport.JsonOptions);
        Console.WriteLine(message);
        return true;
    }

    /// <summary>
    /// Every console sink hashes and compares equal to every other, so a hash-based set holds at
    /// most one of them.
    /// </summary>
    private static int hash = nameof(TelemetrySinkConsole).GetHashCode();
    public override int GetHashCode()
    {
        return hash;
    }

    public override bool Equals(object? obj)
    {
        return obj is TelemetrySinkConsole;
    }

    protected override async ValueTask DisposeAsync(bool disposing)
    {
        if (_disposed) return;
        _disposed = true;
        await base.DisposeAsync(disposing);
    }
}
