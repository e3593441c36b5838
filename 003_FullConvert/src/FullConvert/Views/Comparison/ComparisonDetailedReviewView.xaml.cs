/*
 * Code-behind for the detailed comparison review control, which loads its XAML and exposes
 * DataContext as the comparison review view model.
 */
namespace FullConvert.Views.Comparison;

using System.Windows.Controls;

public partial class ComparisonDetailedReviewView : UserControl
{
    #region Constructors

    public ComparisonDetailedReviewView()
    {
        this.InitializeComponent();
    }

    #endregion

    #region Properties

    /// <summary>
    /// The cast throws if DataContext holds a different type.
    /// </summary>
    private ViewModels.Comparison.ComparisonReviewViewModel Model =>
        (ViewModels.Comparison.ComparisonReviewViewModel)this.DataContext;

    #endregion
}
