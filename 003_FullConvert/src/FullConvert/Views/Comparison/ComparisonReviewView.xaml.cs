/*
 * Code-behind for the comparison review container control, which only loads its XAML layout.
 */
namespace FullConvert.Views.Comparison;

using System.Windows.Controls;

public partial class ComparisonReviewView : UserControl
{
    #region Constructors

    public ComparisonReviewView()
    {
        this.InitializeComponent();
    }

    #endregion
}
