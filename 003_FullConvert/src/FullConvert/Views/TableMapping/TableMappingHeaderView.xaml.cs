/*
 * Code-behind for the table mapping header; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.TableMapping;

public partial class TableMappingHeaderView : UserControl
{
    public TableMappingHeaderView()
    {
        InitializeComponent();
    }
}
