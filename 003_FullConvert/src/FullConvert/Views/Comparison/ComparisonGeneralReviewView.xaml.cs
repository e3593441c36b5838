/*
 * Code-behind for the general comparison review control, which only loads its XAML layout.
 */
namespace FullConvert.Views.Comparison;

using System.Windows.Controls;

public partial class ComparisonGeneralReviewView : UserControl
{
    #region Constructors

    public ComparisonGeneralReviewView()
    {
        this.InitializeComponent();
    }

    #endregion
}
