/*
 * Wizard frame that adds a Finish button to cancel, back and next; Model casts DataContext to
 * WizardViewModel.
 */
using FullConvert.ViewModels;

namespace FullConvert.Views;

/// <summary>
/// Interaction logic for WizardView.xaml
/// </summary>
public partial class WizardView
{
    public WizardView()
    {
        InitializeComponent();
    }
    
    private WizardViewModel Model => (WizardViewModel) DataContext;
}
