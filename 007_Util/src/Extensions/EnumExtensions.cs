/*
 * Extension methods the files call and no file declared: attribute lookup on enum members, members
 * and objects, enum member names, the enum's values, DateTime truncation, adding key/value pairs to a
 * dictionary, debug logging of a value, and the short report forms of an exception and a number.
 */
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

namespace Util.Extensions;

public static class EnumExtensions
{
    /// <summary>The attribute of an enum member, a member (PropertyInfo...) or an object's type; null when absent.</summary>
    public static TAttribute? GetAttribute<TAttribute>(this object? item) where TAttribute : Attribute => item switch
    {
        null => null,
        Enum e => e.GetType().GetField(e.ToString()) is { } field ? field.GetCustomAttribute<TAttribute>(false) : null,
        MemberInfo m => m.GetCustomAttribute<TAttribute>(true),
        _ => item.GetType().GetCustomAttribute<TAttribute>(true),
    };

    /// <summary>The name an enum member is saved under: its EnumMember value, else its name.</summary>
    public static string ToEnumMember<T>(this T value) where T : Enum
        => value.GetAttribute<EnumMemberAttribute>()?.Value ?? value.ToString();

    /// <summary>All values of the enum.</summary>
    public static T[] Values<T>() where T : struct, Enum => Enum.GetValues<T>();

    /// <summary>The Description attribute's text of an enum member, else its name.</summary>
    public static string? Description(Enum value) => ObjectExtensions.Description(value);

    /// <summary>The time cut down to a whole multiple of the given ticks (1000000 ticks: 100 ms).</summary>
    public static DateTime Truncate(this DateTime value, long ticks)
        => ticks <= 0 ? value : new DateTime(value.Ticks - value.Ticks % ticks, value.Kind);

    public static void AddRange<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, IEnumerable<KeyValuePair<TKey, TValue>> items)
    {
        foreach (var (k, v) in items)
            dictionary[k] = v;
    }

    public static void AddRange(this Dictionary<string, string> dictionary, params (string key, string? value)[] items)
    {
        foreach (var (k, v) in items)
            dictionary[k] = v;
    }

    /// <summary>Adds the value to the key's list, starting the list on the key's first value.</summary>
    public static void Append<TKey, TValue>(this Dictionary<TKey, List<TValue>> dictionary, TKey key, TValue value)
    {
        if (!dictionary.TryGetValue(key, out var list))
            dictionary[key] = list = new List<TValue>();
        list.Add(value);
    }

    /// <summary>Writes the text to the debug log.</summary>
    public static void DebugLog(this string text, string title = null, [CallerMemberName] string callerName = null)
        => Helper.DebugLog(title ?? text, title is null ? null : text, null, callerName);

    /// <summary>Writes the exception to the debug log.</summary>
    public static void DebugLog(this Exception exception, string title = null, string additionalInfo = null, [CallerMemberName] string callerName = null)
        => Helper.DebugLog(exception, title, additionalInfo, null, callerName);

    /// <summary>An exception as text: its messages, with the stack traces when asked.</summary>
    public static string ToReport(this Exception exception, bool withStackTrace = false)
        => exception is null ? null : withStackTrace ? Helper.StackedExceptionDetails(exception) : Helper.StackedExceptionMessages(exception);

    /// <summary>A number as text with at most the given decimals (invariant culture).</summary>
    public static string? ToReport(this double? value, int decimals)
        => value?.ToString("0." + new string('#', Math.Max(decimals, 0)), CultureInfo.InvariantCulture);

    public static string ToReport(this double value, int decimals) => ((double?)value).ToReport(decimals)!;
}
