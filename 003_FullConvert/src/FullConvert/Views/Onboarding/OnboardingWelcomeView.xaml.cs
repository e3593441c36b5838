/*
 * Code-behind for the onboarding welcome page; it only loads its markup.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Onboarding;

public partial class OnboardingWelcomeView : UserControl
{
    public OnboardingWelcomeView()
    {
        InitializeComponent();
    }
}
