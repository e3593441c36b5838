/*
 * Appends each event as a UTF-8 JSON line to a file that stays open for the sink's lifetime. The
 * constructor creates the directory, opens the stream and only then marks the sink initialized,
 * which releases the base ingestion loop. Disposal drains the queue before flushing and closing
 * the stream.
 */
using System.Text;
using System.Text.Json;
using Util.Helpers;
using Util.Json;

namespace Util.Telemetry.Sinks;


public class TelemetrySinkFile : TelemetrySink
{
    public TelemetrySinkFile(string filePath)
    {
        _hash = HashCode.Combine(filePath);
        FileHelper.DirectoryTryCreate(Path.GetDirectoryName(filePath));
        // Append creates the file if it is absent and writes at its end. ReadWrite sharing lets
        // other handles read or write the file while it is open.
        _stream = new FileStream(filePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
        IsInitialized = true;
    }

    private readonly FileStream _stream;
    private bool _disposed;

    public string FilePath => _stream.Name;

    protected override async Task<bool> ProcessEvent(TelemetryEvent item)
    {
        var message = JsonSerializer.Serialize(item, IToReport.JsonOptions);
        await _stream.WriteAsync(Encoding.UTF8.GetBytes(message + Environment.NewLine), _cancelSource.Token);
        return true;
    }

    private int _hash;
    public override int GetHashCode()
    {
        return _hash;
    }

    public override bool Equals(object? obj)
    {
        var o = obj as TelemetrySinkFile;
        return o is not null && o.FilePath == FilePath;
    }

    protected override async ValueTask DisposeAsync(bool disposing)
    {
        if (_disposed) return;
        _disposed = true;
        // The base drains the queue first, so the stream stays open while queued events are still
        // being written.
        await base.DisposeAsync(disposing);

        if (disposing)
        {
            await _stream.FlushAsync();
            await _stream.DisposeAsync();
        }
    }
}
