/*
 * Maps the chosen accent to a colour and writes brushes derived from it into the application's
 * resources under fixed keys, along with copies of existing theme brushes. Because it changes
 * Application.Current.Resources, it has to run on the UI thread, and the theme brushes it reads
 * must already be loaded.
 */
using System.Collections.Immutable;
using System.Windows.Media;
using ActiproSoftware.Windows.Themes;
using Util.Extensions;
using static System.Windows.Media.Color;
using static System.Windows.Application;
using static System.Windows.Media.Colors;
using static System.Windows.Media.SolidColorBrush;

public static class AccentThemer
{
    public enum AccentType { Blue, Orange, Green, Purple }
    
    public static void ApplyAccentTheme(AccentType accent)
    {
        var themeName = ThemeManager.CurrentTheme;
        // Any enum value not listed falls back to the blue accent.
        var color = accent switch
        {
            AccentType.Blue   => SteelBlue,
            AccentType.Orange => Orange,
            AccentType.Green  => Green,
            AccentType.Purple => Purple,
            _                 => SteelBlue
        };
        
        Current.Resources["wav"] = new SolidColorBrush(color);
        Current.Resources[AssetResourceKeys.StatusBarBackgroundNormalBrushKey] = new SolidColorBrush(color);
        // Both title-bar inner borders reuse whatever container medium background brush is current
        // at call time.
        Current.Resources[AssetResourceKeys.WindowTitleBarInnerBorderActiveBrushKey] = Current.Resources[AssetResourceKeys.ContainerMediumBackgroundNormalBrushKey];
        Current.Resources[AssetResourceKeys.WindowTitleBarInnerBorderInactiveBrushKey] = Current.Resources[AssetResourceKeys.ContainerMediumBackgroundNormalBrushKey];

        // Same hue at half opacity, with alpha 128 of 255.
        Current.Resources["his"] = new SolidColorBrush(FromArgb(128, color.R, color.G, color.B));

        var isLightTheme = themeName.ContainsSimple("Light");
        // This flips the sign of every offset below: on light themes positive offsets lighten the
        // colour, and on dark themes they darken it.
        var ofAdjustment = isLightTheme ? 1 : -1;

        Current.Resources["wau"] = new SolidColorBrush(Clamp(color, 30 * ofAdjustment));
        Current.Resources["wat"] = new SolidColorBrush(Clamp(color, -30 * ofAdjustment));
        // Example: SteelBlue (70,130,180) with +150 becomes (220,255,255), and with -150 on a dark
        // theme it becomes (0,0,30).
        Current.Resources["was"] = new SolidColorBrush(Clamp(color, 150 * ofAdjustment));

        // FindResource throws when a key isn't found, so these theme brushes must exist before
        // this runs.
        Current.Resources["iav"] = Current.FindResource(AssetResourceKeys.DocumentTextForegroundNormalBrushKey);
        Current.Resources["iau"] = Current.FindResource(AssetResourceKeys.DocumentTextAccent2ForegroundNormalBrushKey);
        Current.Resources["iat"] = Current.FindResource(AssetResourceKeys.DocumentTextAccent1ForegroundNormalBrushKey);
        Current.Resources["iar"] = Current.FindResource(isLightTheme ? AssetResourceKeys.ContainerLightBackgroundNormalBrushKey : AssetResourceKeys.ContainerDarkBackgroundNormalBrushKey);

        Current.Resources["ajc"] = new SolidColorBrush(Clamp(Red, 50 * ofAdjustment));
        Current.Resources["ajb"] = new SolidColorBrush(Clamp(Green, 30 * ofAdjustment));
        Current.Resources["ais"] = new SolidColorBrush(Clamp(Red, 50 * ofAdjustment));
        Current.Resources["air"] = new SolidColorBrush(Clamp(Green, 50 * ofAdjustment));
    }

    /// <summary>
    /// Adds the same offset to each channel, saturating at 0 and 255 through Byte. The result is
    /// always fully opaque, and the input alpha is dropped.
    /// </summary>
    private static Color Clamp(Color color, int adjustment) =>
        FromArgb(255, Byte(color.R + adjustment), Byte(color.G + adjustment), Byte(color.B + adjustment));

    private static byte Byte(int value) =>
        value switch { < 0 => byte.MinValue, _ => (byte)Math.Min(byte.MaxValue, value) };
}
