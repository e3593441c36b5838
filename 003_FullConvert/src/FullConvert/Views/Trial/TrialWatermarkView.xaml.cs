/*
 * Trial watermark overlay. It exposes a bindable InfoText string, and its BuyLicense click handler
 * opens the contact page through UpdateHelper.
 */
namespace FullConvert.Views.Trial;

/// <summary>
/// Interaction logic for TrialWatermarkView.xaml
/// </summary>
public partial class TrialWatermarkView
{
    public TrialWatermarkView()
    {
        InitializeComponent();
    }

    public static readonly System.Windows.DependencyProperty infoTextProperty = System.Windows.DependencyProperty.Register(
        nameof(InfoText), typeof(string), typeof(System.Windows.Controls.UserControl));

    /// <summary>
    /// Stored in the dependency property, so bindings and styles can set it.
    /// </summary>
    public string InfoText
    {
        get => (string)GetValue(infoTextProperty);
        set => SetValue(infoTextProperty, value);
    }

    private void BuyLicense(object sender, System.Windows.RoutedEventArgs e) =>
        UpdateHelper.OpenContactPage();
}
