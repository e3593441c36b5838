/*
 * Code-behind for a manually mapped column row; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.TableMapping;

public partial class ManuallyMappedColumnView : UserControl
{
    public ManuallyMappedColumnView()
    {
        InitializeComponent();
    }
}
