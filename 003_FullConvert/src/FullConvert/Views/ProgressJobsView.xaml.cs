/*
 * Loads the progress jobs markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class ProgressJobsView {
    public ProgressJobsView() {
        InitializeComponent();
    }
}
