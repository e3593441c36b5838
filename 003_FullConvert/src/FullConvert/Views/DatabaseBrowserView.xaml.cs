/*
 * Code-behind for the database object tree. Selecting a node sets the view model's active table.
 * Expanding a node fetches that table's metadata and fills the node with the categories built from
 * it.
 */
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class DatabaseBrowserView : UserControl
{
    public DatabaseBrowserView()
    {
        InitializeComponent();
    }

    private DatabaseBrowserViewModel Model => (DatabaseBrowserViewModel)DataContext;

    private void ObjectsTree_OnSelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
    {
        // A selection that is not an ObjectViewModel gives null, which clears the active table.
        var item = Tree.SelectedValue as ObjectViewModel;
        Model.ActiveTable = item;
    }

    private async void Tree_OnExpanded(object sender, RoutedEventArgs e)
    {
        // Expanded bubbles up through nested items, so the original source identifies the node
        // actually opened; every expand triggers a new fetch.
        var el = (e.OriginalSource as TreeViewItem)?.DataContext;
        if (el is ObjectViewModel item)
        {
            var data = await Model.FetchTableMetadata(item.Name);
            item.Populate(DatabaseBrowserViewModel.TableCategories(data));
        }
    }
}
