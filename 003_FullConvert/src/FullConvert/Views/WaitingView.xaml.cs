/*
 * Waiting screen where Escape marks the key handled and calls Done on its WaitingViewModel.
 */
using System.Windows.Input;
using FullConvert.ViewModels;

namespace FullConvert.Views;

/// <summary>
/// Interaction logic for WaitingView.xaml
/// </summary>
public partial class WaitingView
{
    public WaitingView()
    {
        InitializeComponent();
    }

    public WaitingViewModel Model => (WaitingViewModel)DataContext;

    private void WaitingView_OnKeyDown(object sender, KeyEventArgs e)
    {
        if (e.Key == Key.Escape)
        {
            e.Handled = true;
            // With no DataContext, the null check skips Done. A DataContext of another type throws
            // in the cast instead.
            Model?.Done();
        }
    }
}
