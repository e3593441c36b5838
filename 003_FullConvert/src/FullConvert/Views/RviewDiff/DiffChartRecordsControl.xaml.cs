/*
 * Loads the record difference chart markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.RviewDiff;

public partial class DiffChartRecordsControl {
    public DiffChartRecordsControl() {
        InitializeComponent();
    }
}
