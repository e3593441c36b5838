/*
 * Loads the table review markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class TableReviewControl {
    public TableReviewControl() {
        InitializeComponent();
    }
}
