/*
 * Code-behind for the trial-ended screen; it only loads its markup.
 */
namespace FullConvert.Views.Trial;

/// <summary>
/// Interaction logic for TrialEndedView.xaml
/// </summary>
public partial class TrialEndedView
{
    public TrialEndedView()
    {
        InitializeComponent();
    }
}
