/*
 * Loads the table difference chart markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.RviewDiff;

public partial class DiffChartTableControl {
    public DiffChartTableControl() {
        InitializeComponent();
    }
}
