/*
 * Loads the global progress statistics markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class ProgressGlobalStatsView {
    public ProgressGlobalStatsView() {
        InitializeComponent();
    }
}
