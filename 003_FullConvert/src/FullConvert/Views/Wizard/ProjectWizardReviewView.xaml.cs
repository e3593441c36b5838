/*
 * Wizard review page. It receives its ProjectWizardViewModel through the constructor and sets it
 * as DataContext after loading the markup.
 */
using FullConvert.ViewModels.Wizard;

namespace FullConvert.Views.Wizard;

/// <summary>
/// Interaction logic for ProjectWizardReviewView.xaml
/// </summary>
public partial class ProjectWizardReviewView
{
    public ProjectWizardReviewView(ProjectWizardViewModel model)
    {
        InitializeComponent();
        DataContext = model;
    }
}
