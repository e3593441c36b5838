/*
 * Loads the table selection markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class SelectTableView {
    public SelectTableView() {
        InitializeComponent();
    }
}
