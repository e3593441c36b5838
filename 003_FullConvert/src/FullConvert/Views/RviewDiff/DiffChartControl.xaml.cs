/*
 * Loads the difference chart markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.RviewDiff;

public partial class DiffChartControl {
    public DiffChartControl() {
        InitializeComponent();
    }
}
