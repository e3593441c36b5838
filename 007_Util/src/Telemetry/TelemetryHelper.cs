/*
 * Extension helpers for building telemetry data dictionaries and normalizing timestamps. The Add
 * helpers skip null, empty or zero values, so events carry only entries that have content. All the
 * time helpers apply the same Truncate(1000000L), so DateTime values and strings agree.
 */
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using Util.Extensions;

namespace Util.Telemetry;

public static class TelemetryHelper
{
    /// <summary>
    /// ToJsonValue
    /// </summary>
    public static string? ToJsonValue(this bool item)
        => item ? ha.bkk(-1262927900) : ha.bkk(-1262941676);

    /// <summary>
    /// 若 value 不为空则添加到字典
    /// </summary>
    public static Dictionary<string, string> AddIfHasContent(this Dictionary<string, string> item, string key, string? value)
    {
        // Dictionary.Add throws on a duplicate key, so each key can be added only once per
        // dictionary; a null key or a value without content is skipped silently.
        if (key is not null && value.HasContent()) item.Add(key, value);
        return item;
    }

    /// <summary>
    /// 若 value 不为 0 则添加到字典
    /// </summary>
    public static Dictionary<string, string> AddIfNotZero(this Dictionary<string, string> item, string key, int? value)
        => AddIfNotZero(item, key, value is not null ? (long)value : default);

    /// <summary>
    /// 若 value 不为 0 则添加到字典
    /// </summary>
    public static Dictionary<string, string> AddIfNotZero(this Dictionary<string, string> item, string key, long? value)
    {
        if (key is not null && value is not null)
        {
            // Zero is dropped: 42 is stored as "42", while 0 adds nothing. The int? overload
            // passes null on as 0L, so a null int is skipped the same way.
            if (value != 0) item.Add(key, value.ToString()!);
        }
        return item;
    }

    /// <summary>
    /// 若 value 不为 0 则添加到字典
    /// </summary>
    public static Dictionary<string, string> AddIfNotZero(this Dictionary<string, string> item, string key, double? value)
    {
        if (key is not null && value is not null)
        {
            // Non-zero doubles are formatted through ToReport(2) rather than ToString.
            if (value != 0) item.Add(key, value.ToReport(2)!);
        }
        return item;
    }

    /// <summary>
    /// 生成可发送的时间(去掉毫秒)
    /// </summary>
    [return: NotNullIfNotNull("item")]
    public static DateTime? SanitizeNullable(DateTime? item)
        => item is null ? null : item.Value.Truncate(1000000L);

    /// <summary>
    /// 生成可发送的时间(去掉毫秒)
    /// </summary>
    public static DateTime Sanitize(DateTime item) => item.Truncate(1000000L);

    /// <summary>
    /// 生成可发送的时间字符串
    /// </summary>
    public static string SanitizeToString(this DateTime? item)
        => SanitizeToStringNullable(item ?? DateTime.UtcNow)!;

    /// <summary>
    /// 生成可发送的时间字符串
    /// </summary>
    [return: NotNullIfNotNull("item")]
    public static string? SanitizeToStringNullable(DateTime? item)
        => item?.Truncate(1000000L)
            .ToString(CultureInfo.InvariantCulture);
}
