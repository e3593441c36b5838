/*
 * Wizard info page; its constructor takes conversion and trial flags and loads the markup.
 */
namespace FullConvert.Views.Wizard;

/// <summary>
/// Interaction logic for ProjectWizardInfoView.xaml
/// </summary>
public partial class ProjectWizardInfoView
{
    public ProjectWizardInfoView(bool isConversion, bool isTrial)
    {
        InitializeComponent();
    }
}
