/// <summary>
/// Immutable reading with optional elapsed time, current value and limit.
/// </summary>
internal readonly record struct MetricSample(
    long Value,
    TimeSpan? Elapsed,
    long? Current,
    long? Limit);
