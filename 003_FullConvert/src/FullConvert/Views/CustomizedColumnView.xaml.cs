/*
 * Code-behind for a customized column entry, where clicking a hyperlink flips that column's
 * selection if its view model allows selecting.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class CustomizedColumnView : UserControl
{
    public CustomizedColumnView()
    {
        InitializeComponent();
    }

    private CustomizedColumnViewModel Model => (CustomizedColumnViewModel)DataContext;

    private void Hyperlink_OnClick(object sender, RoutedEventArgs e)
    {
        // The view model is read from the clicked hyperlink, not from this control, so each row
        // toggles its own item.
        var model = (CustomizedColumnViewModel)((Hyperlink)sender).DataContext;
        if (model.SelectionEnabled)
        {
            model.Selected = !model.Selected;
        }
    }
}
