// Stand-in for the ActiproSoftware WPF controls and themes, a commercial library that no registry
// serves. It holds only the types and members that 003_FullConvert calls (AccentThemer.cs,
// App/Controls/App.xaml.cs, AppHelpers.cs, ViewModels/Options.cs.cs, BaseReplicationReviewViewModel.cs,
// ViewModels/Categories.cs), written from those calls. A theme is a plain set of brushes: setting
// ThemeManager.CurrentTheme puts one brush under each AssetResourceKeys key into the application's
// resources, light or dark after the theme's name. Int32EditBox is a TextBox that holds a clamped
// Int32 Value; ThemedDataGrid is WPF's DataGrid.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ActiproSoftware.Windows.Themes
{
    public static class AssetResourceKeys
    {
        public static readonly string ContainerDarkBackgroundNormalBrushKey = nameof(ContainerDarkBackgroundNormalBrushKey);
        public static readonly string ContainerLightBackgroundNormalBrushKey = nameof(ContainerLightBackgroundNormalBrushKey);
        public static readonly string ContainerMediumBackgroundNormalBrushKey = nameof(ContainerMediumBackgroundNormalBrushKey);
        public static readonly string DocumentTextAccent1ForegroundNormalBrushKey = nameof(DocumentTextAccent1ForegroundNormalBrushKey);
        public static readonly string DocumentTextAccent2ForegroundNormalBrushKey = nameof(DocumentTextAccent2ForegroundNormalBrushKey);
        public static readonly string DocumentTextForegroundNormalBrushKey = nameof(DocumentTextForegroundNormalBrushKey);
        public static readonly string StatusBarBackgroundNormalBrushKey = nameof(StatusBarBackgroundNormalBrushKey);
        public static readonly string WindowTitleBarInnerBorderActiveBrushKey = nameof(WindowTitleBarInnerBorderActiveBrushKey);
        public static readonly string WindowTitleBarInnerBorderInactiveBrushKey = nameof(WindowTitleBarInnerBorderInactiveBrushKey);
    }

    public static class ThemeManager
    {
        private static string currentTheme = string.Empty;

        public static bool AreNativeThemesEnabled { get; set; }

        /// <summary>Setting a theme name puts its brushes into the application's resources.</summary>
        public static string CurrentTheme
        {
            get => currentTheme;
            set
            {
                currentTheme = value ?? string.Empty;
                if (Application.Current != null) ApplyBrushes(Application.Current.Resources, !currentTheme.Contains("Dark", StringComparison.OrdinalIgnoreCase));
            }
        }

        private static void ApplyBrushes(ResourceDictionary resources, bool light)
        {
            Color Pick(byte lightValue, byte darkValue) { var v = light ? lightValue : darkValue; return Color.FromRgb(v, v, v); }

            resources[AssetResourceKeys.ContainerDarkBackgroundNormalBrushKey] = new SolidColorBrush(Pick(0xD8, 0x1E));
            resources[AssetResourceKeys.ContainerLightBackgroundNormalBrushKey] = new SolidColorBrush(Pick(0xFA, 0x3C));
            resources[AssetResourceKeys.ContainerMediumBackgroundNormalBrushKey] = new SolidColorBrush(Pick(0xEE, 0x2D));
            resources[AssetResourceKeys.DocumentTextForegroundNormalBrushKey] = new SolidColorBrush(Pick(0x1E, 0xF0));
            resources[AssetResourceKeys.DocumentTextAccent1ForegroundNormalBrushKey] = new SolidColorBrush(light ? Colors.SteelBlue : Colors.LightSkyBlue);
            resources[AssetResourceKeys.DocumentTextAccent2ForegroundNormalBrushKey] = new SolidColorBrush(light ? Colors.DarkOrange : Colors.Orange);
            resources[AssetResourceKeys.StatusBarBackgroundNormalBrushKey] = new SolidColorBrush(Colors.SteelBlue);
            resources[AssetResourceKeys.WindowTitleBarInnerBorderActiveBrushKey] = new SolidColorBrush(Pick(0xEE, 0x2D));
            resources[AssetResourceKeys.WindowTitleBarInnerBorderInactiveBrushKey] = new SolidColorBrush(Pick(0xEE, 0x2D));
        }
    }
}

namespace ActiproSoftware.Windows.Controls.Editors
{
    /// <summary>A TextBox that edits an Int32 Value kept between Minimum and Maximum.</summary>
    public class Int32EditBox : TextBox
    {
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(int?), typeof(Int32EditBox),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, _) => ((Int32EditBox)d).ShowValue()));

        public int Minimum { get; set; } = int.MinValue;

        public int Maximum { get; set; } = int.MaxValue;

        public int? Value
        {
            get => (int?)GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }

        private void ShowValue()
        {
            var text = Value?.ToString(System.Globalization.CultureInfo.CurrentCulture) ?? string.Empty;
            if (Text != text) Text = text;
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (string.IsNullOrWhiteSpace(Text)) { Value = null; return; }
            if (int.TryParse(Text, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.CurrentCulture, out var parsed))
            {
                Value = Math.Clamp(parsed, Minimum, Maximum);
            }
        }
    }
}

namespace ActiproSoftware.Windows.Controls.DataGrid
{
    public class ThemedDataGrid : System.Windows.Controls.DataGrid
    {
    }
}

namespace ActiproSoftware.Windows.Extensions
{
    public static class ListExtensions
    {
        /// <summary>Adds each item to the end of the list, in order.</summary>
        public static void AddRange<T>(IList<T> list, IEnumerable<T> items)
        {
            foreach (var item in items) list.Add(item);
        }
    }
}
