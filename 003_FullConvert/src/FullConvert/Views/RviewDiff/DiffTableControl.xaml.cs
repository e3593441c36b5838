/*
 * Shows the replication review's row differences. On Loaded it registers itself on the review view
 * model, which can then reach this control and its two cell templates, plain and changed, taken
 * from the control's resources.
 */
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.RviewDiff;

public partial class DiffTableControl : UserControl
{
    public DiffTableControl()
    {
        InitializeComponent();

        Loaded += DiffTableControl_OnLoaded;
    }
    

    public BaseReplicationReviewViewModel? Model
        => (BaseReplicationReviewViewModel)DataContext;
    
    public DataTemplate? CellTemplate
        => (DataTemplate)FindResource("diffcell");

    public DataTemplate? CellTemplateChanged
        => (DataTemplate)FindResource("diffcellChanged");
    
    private void DiffTableControl_OnLoaded(object sender, RoutedEventArgs e)
    {
        // Needs DataContext to hold the review model when Loaded fires; if DataContext is null,
        // this line throws.
        Model!.DiffTableControl = this;
    }
}
