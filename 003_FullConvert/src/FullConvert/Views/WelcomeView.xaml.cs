/*
 * Welcome screen code-behind; Model casts DataContext to WelcomeViewModel and throws if it holds
 * another type.
 */
using FullConvert.ViewModels;

namespace FullConvert.Views;

/// <summary>
/// Interaction logic for WelcomeView.xaml
/// </summary>
public partial class WelcomeView
{
    public WelcomeView()
    {
        InitializeComponent();
    }

    public WelcomeViewModel Model => (WelcomeViewModel)DataContext;
}
