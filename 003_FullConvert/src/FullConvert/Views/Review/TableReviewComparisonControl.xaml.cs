/*
 * Loads the table comparison markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class TableReviewComparisonControl {
    public TableReviewComparisonControl() {
        InitializeComponent();
    }
}
