/*
 * Converts icon names to display strings; one-character names pass through unchanged, others go
 * through Icon then Text.
 */
using System.Collections.Concurrent;

namespace Util;

public partial class FontAwesome
{
    /// <summary>
    /// Maps FA5+XML Icon notation to font string to be used in XAML.TextBlock
    /// </summary>
    public static string Xaml(string iconName)
    {
        // Null and empty names fail this pattern and fall through to the lookup.
        if (iconName is string { Length: 1 } && iconName is string name)
        {
            return name;
        }

        return Text(Icon(iconName));
    }
}
