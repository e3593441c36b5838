/*
 * Offers activation during the trial. Clicking the offer asks the activation host bound to App to
 * show code activation.
 */
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views.Trial;

public partial class TrialActivateOfferView : UserControl
{
    public TrialActivateOfferView()
    {
        InitializeComponent();
    }
    
    public static readonly DependencyProperty AppProperty =
        DependencyProperty.Register(nameof(App), typeof(ActivationHost), typeof(UserControl));
    /// <summary>
    /// Bindable property that holds the host used for activation.
    /// </summary>
    public ActivationHost? App
    {
        get { return (ActivationHost)GetValue(AppProperty); }
        set { SetValue(AppProperty, value); }
    }

    private void ShowActivationScreen(object sender, RoutedEventArgs e)
    {
        // Nothing happens when no host is bound and App is null.
        App?.ShowCodeActivation(false);
    }
}
