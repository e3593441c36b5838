/*
 * Code-behind for the saving screen; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class SavingView : UserControl
{
    public SavingView()
    {
        InitializeComponent();
    }
}
