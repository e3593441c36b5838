/*
 * Project wizard frame with cancel, back and next buttons around a content area. Model reads
 * DataContext as a ProjectWizardViewModel.
 */
using FullConvert.ViewModels.Wizard;

namespace FullConvert.Views.Wizard;

/// <summary>
/// Interaction logic for ProjectWizardView.xaml
/// </summary>
public partial class ProjectWizardView
{
    public ProjectWizardView()
    {
        InitializeComponent();
    }
    
    private ProjectWizardViewModel Model => (ProjectWizardViewModel) DataContext;
}
