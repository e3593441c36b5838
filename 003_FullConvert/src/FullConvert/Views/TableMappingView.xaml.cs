/*
 * Code-behind for the table mapping screen; it loads its XAML and types DataContext as the table
 * mapping view model.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class TableMappingView : UserControl
{
    public TableMappingView()
    {
        InitializeComponent();
    }

    private TableMappingViewModel Model
        => (TableMappingViewModel)DataContext;
}
