/*
 * Code-behind for a table's Where screen; it loads its XAML and casts DataContext to the table
 * mapping view model.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.TableMapping;

public partial class TableMappingWhereView : UserControl
{
    public TableMappingWhereView()
    {
        InitializeComponent();
    }

    private TableMappingViewModel Model
        => (TableMappingViewModel) DataContext;
}
