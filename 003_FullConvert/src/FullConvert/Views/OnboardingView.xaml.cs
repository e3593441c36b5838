/*
 * Code-behind for the onboarding container; it only loads its markup.
 */
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class OnboardingView : UserControl
{
    public OnboardingView()
    {
        InitializeComponent();
    }
}
