/*
 * Represents one telemetry occurrence: a name, key/value data, a generated id, a creation time and
 * an optional shared context. Every constructor funnels into one that sets the name and copies the
 * supplied pairs into Data. The enum-typed overloads first convert the type to its enum-member
 * string. TelemetrySvc.Send fills Context later if it is still null.
 */
using System.Text.Json.Serialization;
using Util.Extensions;
using Util.Json.Attributes;

namespace Util.Telemetry;

/// <summary>
/// TelemetryEvent
/// </summary>
[ToJson(IgnoreEmptyCollection = true, IgnoreEmptyNotNullString = true)]
public record TelemetryEvent
{
    TelemetryContext? _context;
    readonly Guid _eventId = Guid.NewGuid();
    readonly string _eventName;
    /// <summary>
    /// Captured when the event object is created, not when it is sent, and passed through
    /// TelemetryHelper.Sanitize so it matches the other sanitized timestamps.
    /// </summary>
    readonly DateTime _timestamp = TelemetryHelper.Sanitize(DateTime.UtcNow);
    readonly Dictionary<string, string> _data = [];
    Func<TelemetryEvent, bool, Task>? _onResult;

    public TelemetryEvent(string eventName, IEnumerable<KeyValuePair<string, string>>? data = null)
    {
        _eventName = eventName;
        // A null data argument leaves Data empty rather than null.
        if (data is not null) Data.AddRange(data);
    }

    /// <summary>
    /// ctor
    /// </summary>
    public TelemetryEvent(string eventName, params (string key, string? value)[]? data)
    {
        _eventName = eventName;
        if(data is not null) Data.AddRange(data);
    }

    /// <summary>
    /// ctor
    /// </summary>
    public TelemetryEvent(TelemetryEventType eventType, IEnumerable<KeyValuePair<string, string>>? data = null)
        : this(eventType.ToEnumMember(), data) { }

    /// <summary>
    /// ctor
    /// </summary>
    public TelemetryEvent(TelemetryEventType eventType, params (string key, string? value)[]? data)
        : this(eventType.ToEnumMember(), data) { }

    [JsonPropertyName("context")]
    public TelemetryContext? Context { get => _context; set => _context = value; }

    [JsonPropertyName("event_id")]
    public Guid EventId => _eventId;

    [JsonPropertyName("event")]
    public string EventName => _eventName;

    [JsonPropertyName("time")]
    public DateTime Timestamp => _timestamp;

    [JsonPropertyName("data")]
    public Dictionary<string, string> Data => _data; // never null

    /// <summary>
    /// Excluded from JSON; callers can attach a callback here, and nothing in this record invokes
    /// it.
    /// </summary>
    [JsonIgnore]
    public Func<TelemetryEvent, bool, Task>? OnResult { get => _onResult; set => _onResult = value; }
}
