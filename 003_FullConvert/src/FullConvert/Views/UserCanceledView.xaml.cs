/*
 * Screen shown after a cancellation; Model reads DataContext as a ProgressViewModel.
 */
using FullConvert.ViewModels;

namespace FullConvert.Views;

/// <summary>
/// Interaction logic for UserCanceledView.xaml
/// </summary>
public partial class UserCanceledView
{
    public UserCanceledView()
    {
        InitializeComponent();
    }
    
    private ProgressViewModel Model => (ProgressViewModel) DataContext;
}
