/*
 * Queues events from any thread and feeds them, in order, to the derived ProcessEvent from one
 * background loop that the constructor starts. Derived constructors must set IsInitialized last,
 * because the loop waits for it. Disposal stops intake, waits a bounded time for the queue to
 * empty, then cancels the shared token and frees the queue.
 */
using System.Collections.Concurrent;
using System.Text.Json;
using Util.Extensions;

namespace Util.Telemetry;


public abstract class TelemetrySink : ITelemetrySink, IEquatable<object>, IAsyncDisposable
{
    private readonly BlockingCollection<TelemetryEvent> _collection = new();
    protected readonly CancellationTokenSource _cancelSource = new();
    private bool _skipDisposing;
    private bool _disposed;

    protected TelemetrySink()
    {
        Task.Run(() => IngestionLoop(), CancellationToken.None);
    }

    private bool _isInitialized;
    public bool IsInitialized { get => _isInitialized; protected set => _isInitialized = value; }

    protected abstract Task<bool> ProcessEvent(TelemetryEvent item);

    private async Task IngestionLoop()
    {
        try
        {
            while (!IsInitialized) await Task.Delay(50);
            // Blocks until an event arrives. The loop ends once adding is completed and the queue
            // is empty, or on cancellation, which the catches absorb.
            foreach (var item in _collection.GetConsumingEnumerable(_cancelSource.Token))
            {
                _skipDisposing = true;
                try { await ProcessEvent(item); } catch (Exception ex) { Helper.DebugLog(ex, null, nameof(IngestionLoop)); }
                _skipDisposing = false;
            }
        }
        catch (TaskCanceledException) { }
        catch (OperationCanceledException) { }
        catch (Exception ex) { Helper.DebugLog(ex, null, nameof(IngestionLoop)); }
    }

    public void Send(TelemetryEvent item)
    {
        _collection.Add(item);
    }

    public async ValueTask DisposeAsync()
    {
        await DisposeAsync(true);
        GC.SuppressFinalize(this);
    }

    protected virtual async ValueTask DisposeAsync(bool disposing)
    {
        if (_disposed) return;
        _disposed = true;
        if (disposing)
        {
            _collection.CompleteAdding();
            var t = 0;
            // The wait is 500 ms, then up to 1000 ms more in 50 ms steps, so at most about 1.5 s
            // passes before cancelling.
            await Task.Delay(500);
            while ((_skipDisposing || !_collection.IsCompleted) && t < 1000)
            {
                t += 50;
                await Task.Delay(50);
            }
            await _cancelSource.CancelAsync();
            _collection.Dispose();
        }
    }
}
