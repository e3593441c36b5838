/*
 * Code-behind for a table's key mapping; it loads its XAML and exposes DataContext as the table
 * mapping view model.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.TableMapping;

/// <summary>
/// Interaction logic for TableMappingKeyView.xaml
/// </summary>
public partial class TableMappingKeyView : UserControl
{
    public TableMappingKeyView()
    {
        InitializeComponent();
    }
    
    /// <summary>
    /// Throws InvalidCastException if DataContext holds another type.
    /// </summary>
    private TableMappingViewModel Model
        => (TableMappingViewModel) DataContext;
}
