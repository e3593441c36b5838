/*
 * Passes each event as a JSON string to a Serilog logger obtained for the given path, at
 * Information level. Equality and hash follow the path, so two sinks on one path count as one in a
 * hash-based set. Disposal drains the queue before it disposes the logger.
 */
using Serilog;
using Serilog.Core;
using System.Text.Json;
using Util.Json;

namespace Util.Telemetry.Sinks;


public class TelemetrySinkLogger : TelemetrySink
{
    public TelemetrySinkLogger(string filePath)
    {
        _hash = HashCode.Combine(filePath);
        FilePath = filePath;
        _logger = Helper.LoggerGet(filePath);
        IsInitialized = true;
    }

    private readonly Logger _logger;
    private bool _disposed;

    public string FilePath { get; }

    protected override Task<bool> ProcessEvent(TelemetryEvent item)
    {
        var message = JsonSerializer.Serialize(item, IToReport.JsonOptions);
        _logger.Information(message);
        // The logging call is synchronous, so the method returns an already-completed task.
        return Task.FromResult(true);
    }

    private int _hash;
    public override int GetHashCode()
    {
        return _hash;
    }

    public override bool Equals(object? obj)
    {
        var o = obj as TelemetrySinkLogger;
        return o is not null && o.FilePath == FilePath;
    }

    protected override async ValueTask DisposeAsync(bool disposing)
    {
        if (_disposed) return;
        _disposed = true;
        await base.DisposeAsync(disposing);
        if (disposing)
        {
            await _logger.DisposeAsync();
        }
    }
}
