/*
 * The other half of FontAwesome.Xaml: the icon named in FA5 notation ("fa-address-book",
 * "fas fa-address-book") or by its member name ("AddressBook"), cached by name. An unknown name
 * gives default(FontAwesomeIcon). Name gives an icon's FA5 name back.
 */
using System.Collections.Concurrent;
using System.Globalization;

namespace Util;

public partial class FontAwesome
{
    private static readonly ConcurrentDictionary<string, FontAwesomeIcon> icons = new(StringComparer.Ordinal);

    public static FontAwesomeIcon Icon(string iconName) => icons.GetOrAdd(iconName ?? string.Empty, static name =>
    {
        var last = name.Split(' ', StringSplitOptions.RemoveEmptyEntries).LastOrDefault() ?? string.Empty;
        if (last.StartsWith("fa-", StringComparison.OrdinalIgnoreCase)) last = last[3..];
        var pascal = string.Concat(last.Split('-', '_').Where(p => p.Length > 0)
            .Select(p => char.ToUpper(p[0], CultureInfo.InvariantCulture) + p[1..]));
        return Enum.TryParse<FontAwesomeIcon>(pascal, true, out var icon) ? icon : default;
    });

    /// <summary>The icon's name in FA5 notation (AddressBook gives "fa-address-book"), which Icon reads back.</summary>
    public static string Name(FontAwesomeIcon icon)
        => "fa-" + string.Concat(icon.ToString().Select((c, i) => i > 0 && char.IsUpper(c) ? "-" + char.ToLowerInvariant(c) : char.ToLowerInvariant(c).ToString()));
}
