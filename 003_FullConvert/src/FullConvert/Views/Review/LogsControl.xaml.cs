/*
 * Loads the logs control markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class LogsControl {
    public LogsControl() {
        InitializeComponent();
    }
}
