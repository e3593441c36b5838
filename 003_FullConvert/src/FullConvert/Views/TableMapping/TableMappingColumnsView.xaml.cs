/*
 * Shows the column mapping of one table. Picking a target table passes its qualified name to the
 * table mapping view model. A hyperlink switches the table's inclusion on or off and then checks
 * validity again.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using FullConvert.ViewModels;
using Meta;

namespace FullConvert.Views.TableMapping;

public partial class TableMappingColumnsView : UserControl
{
    public TableMappingColumnsView()
    {
        InitializeComponent();
    }
    
    private TableMappingViewModel Model
        => (TableMappingViewModel)DataContext;

    private void TargetTable_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        // An empty AddedItems means nothing new was picked, so the model keeps its current target.
        if (e.AddedItems.Count == 0) return;
        var target = (QualifiedName)e.AddedItems[0]!;
        Model.TargetName = target;
        ((ComboBox)sender).SelectedItem = target;
    }

    private void ToggleTableSelectedStatus(object sender, RoutedEventArgs e)
    {
        // Uses the hyperlink's own DataContext, not this view's, so it changes the model bound
        // where the link sits.
        var model = (TableMappingViewModel)((Hyperlink)sender).DataContext;
        model.Selected = !model.Selected;
        // Checks validity again after the flip so the result matches the new selection state.
        model.CheckValidity();
    }
}
