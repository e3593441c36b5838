/*
 * Code-behind for the offline trial activation screen; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Trial;

public partial class TrialActivationOfflineView : UserControl
{
    public TrialActivationOfflineView()
    {
        InitializeComponent();
    }
}
