/*
 * Acts as the global telemetry hub. Sinks are kept in a concurrent dictionary keyed by their hash
 * code, and a shared TelemetryContext is built up through SetupContext and SetupContextProject.
 * Send stamps each event with that context and passes it to every registered sink. Adding a sink
 * whose key is already present disposes the old one first, and every sent event is also serialized
 * to the debug log.
 */
using System.Text.Json;
using Util.Extended;
using Util.Extensions;
using Util.Json;
using Util.Telemetry.Events;
using Util.Telemetry.Sinks;

namespace Util.Telemetry;

public static class TelemetrySvc
{
    static bool _telemetryEnabled;
    /// <summary>
    /// The key selector takes the sink's GetHashCode, the same value SinksAdd uses to evict an
    /// earlier entry.
    /// </summary>
    static readonly ConcurrentDictionaryEx<int, ITelemetrySink> _sinks = new(p => p.GetHashCode());
    static TelemetryContext _context = new();

    /// <summary>
    /// 添加 sink
    /// </summary>
    public static void SinksAdd(ITelemetrySink sink)
    {
        try
        {
            // Any sink already stored under the same key is disposed and removed before the new
            // one takes its place. Disposal is fire-and-forget, so it may still be running when
            // the new sink starts receiving events.
            SinksRemove(sink.GetHashCode());
            _sinks.AddOrUpdate(sink);
        }
        catch (Exception e)
        {
            // Failures are only debug-logged; no exception reaches the caller.
            e.DebugLog(null, ha.bkk(-1262964941));
        }
    }

    /// <summary>
    /// 删除 sink
    /// </summary>
    static void SinksRemove(int key)
    {
        _sinks.TryRemove(key, out var oldValue);
        if (oldValue is not null) oldValue.DisposeAsync().RunAndForget();
    }

    /// <summary>
    /// 清空 sinks
    /// </summary>
    public static void SinksClear()
    {
        _sinks.ForEach(p => p.Value.DisposeAsync().RunAndForget());
        _sinks.Clear();
    }

    /// <summary>
    /// 添加 Logger sink
    /// </summary>
    public static void SinksAddLogger(string filePath) => SinksAdd(new TelemetrySinkLogger(filePath));

    /// <summary>
    /// 添加 File sink
    /// </summary>
    public static void SinksAddFile(string filePath) => SinksAdd(new TelemetrySinkFile(filePath));

    /// <summary>
    /// 设置 HttpSc sink
    /// </summary>
    public static void SinksSetupHttpSc(bool isEnabled)
    {
        // Only this method changes TelemetryEnabled. Removal relies on GetSinkHashCode returning
        // the key the HTTP sink instance was stored under.
        TelemetryEnabled = isEnabled;
        if (isEnabled)
        {
            SinksAdd(new TelemetrySinkHttpSc());
        }
        else
        {
            SinksRemove(TelemetrySinkHttpSc.GetSinkHashCode());
        }
    }

    /// <summary>
    /// 发送遥测数据
    /// </summary>
    public static void Send(TelemetryEvent tEvent)
    {
        // An event keeps any context it already has; otherwise it takes the current global record.
        // Later Setup calls replace that record rather than change it, so the stamped context
        // stays fixed.
        tEvent.Context ??= Context;
        foreach (var sink in _sinks.Values)
        {
            sink.Send(tEvent);
        }

        JsonSerializer.Serialize(tEvent,IToReport.JsonOptions).DebugLog();
    }

    /// <summary>
    /// 发送遥测数据
    /// </summary>
    public static void Send(TelemetryEventType eventType, IEnumerable<KeyValuePair<string, string>>? data)
        => Send(new TelemetryEvent(eventType, data));

    /// <summary>
    /// 发送遥测数据
    /// </summary>
    public static void Send(TelemetryEventType eventType, params (string key, string? value)[]? data)
        => Send(new TelemetryEvent(eventType, data));

    /// <summary>
    /// 发送遥测数据
    /// </summary>
    public static void Send(string eventName, Dictionary<string, string>? data = null)
        => Send(new TelemetryEvent(eventName, data));

    /// <summary>
    /// 发送错误
    /// </summary>
    public static void Send(TelemetryEventType eventType, Exception ex, string? process = null)
        => Send(new ErrorEvent(eventType, ex, process));

    /// <summary>
    /// 是否允许遥测(禁用时依旧在本地记日志)
    /// </summary>
    public static bool TelemetryEnabled
    {
        get => _telemetryEnabled;
        private set => _telemetryEnabled = value;
    }

    /// <summary>
    /// 遥测全局上下文
    /// </summary>
    public static TelemetryContext Context
    {
        get => _context;
        private set => _context = value;
    }

    /// <summary>
    /// SetupContext
    /// </summary>
    public static void SetupContext(string licenseCode, string sku, bool isTrial)
    {
        // The with-expression copies the current context, so project and run fields set earlier
        // survive.
        Context = Context with {LicenseCode = licenseCode, Sku = sku, IsTrial = isTrial};
    }

    /// <summary>
    /// SetupContext
    /// </summary>
    public static void SetupContextProject(
        int? projectId,
        Guid? projectUuid,
        int? runId = null,
        Guid? runUuid = null)
    {
        // An omitted run id or run uuid becomes null here, which clears the previous run while the
        // licence fields are kept.
        Context = Context with
        {
            ProjectId = projectId, ProjectUuid = projectUuid,
            RunId = runId, RunUuid = runUuid
        };
    }
}
