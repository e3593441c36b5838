/*
 * Loads the errored tables statistics markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class ErroredTablesStatsView {
    public ErroredTablesStatsView() {
        InitializeComponent();
    }
}
