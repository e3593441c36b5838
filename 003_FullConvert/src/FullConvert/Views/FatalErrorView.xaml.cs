/*
 * Code-behind for the fatal error screen, whose Model property reads its DataContext as a
 * ProgressViewModel.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class FatalErrorView : UserControl
{
    public FatalErrorView()
    {
        InitializeComponent();
    }
    
    private ProgressViewModel Model => (ProgressViewModel)DataContext;
}
