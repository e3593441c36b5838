/*
 * Edits a manually mapped column in place and rechecks the owning table mapping each time focus
 * leaves the control.
 */
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.TableMapping;

public partial class ManuallyMappedInPlaceColumnView : UserControl
{
    public ManuallyMappedInPlaceColumnView()
    {
        InitializeComponent();
    }
    
    private CustomizedColumnViewModel? Model
        => (CustomizedColumnViewModel)DataContext;
    
    private void UserControl_LostFocus(object sender, RoutedEventArgs e)
    {
        // Returns without validating when another handler already marked the event handled.
        if (e.Handled)
        {
            e.Handled = true;
            return;
        }
        
        // Validity is checked on the parent table, not on the column alone.
        Model!.ParentTable.CheckValidity();
    }
}
