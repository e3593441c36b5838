/*
 * Code-behind for an automatically mapped column row; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.TableMapping;

public partial class AutoMappedColumnView : UserControl
{
    public AutoMappedColumnView()
    {
        InitializeComponent();
    }
}
