/*
 * Code-behind for the onboarding trial page; it only loads its markup.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Onboarding;

public partial class OnboardingTrialView : UserControl
{
    public OnboardingTrialView()
    {
        InitializeComponent();
    }
}
