/*
 * Code-behind for the diff table details control; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.RviewDiff;

public partial class DiffTableDetailsControl : UserControl
{
    public DiffTableDetailsControl()
    {
        InitializeComponent();
    }
}
