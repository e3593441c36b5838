/*
 * Lets the user pick a target column for a manually mapped column. A new pick is kept only when
 * the parent table allows target selection; otherwise the combo box goes back to the last accepted
 * index.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.TableMapping;

public partial class ManuallyMappedTargetSelectionColumnView : UserControl
{
    public ManuallyMappedTargetSelectionColumnView()
    {
        InitializeComponent();
    }

    private CustomizedColumnViewModel? Model
        => (CustomizedColumnViewModel)DataContext;

    private string newName;
    /// <summary>
    /// The last accepted selection index; it starts at 0, so a change rejected before any accepted
    /// one resets to the first item.
    /// </summary>
    private int index;
    
    /// <summary>
    /// Setting SelectedIndex in the else branch raises this event again; that second pass either
    /// stores the same index or sets an unchanged one, so it stops there.
    /// </summary>
    private void TargetColumn_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        if (Model!.ParentTable.IsManuallyMappedTargetColumnSelectableOnly == true && e.AddedItems.Count > 0)
        {
            index = ((ComboBox) sender).SelectedIndex;
            newName = (string) e.AddedItems[0]!;
        }
        else
        {
            ((ComboBox) sender).SelectedIndex = index;
        }
    }
}
