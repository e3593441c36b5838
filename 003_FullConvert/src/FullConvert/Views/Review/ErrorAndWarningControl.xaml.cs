/*
 * Loads the errors and warnings markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Review;

public partial class ErrorAndWarningControl {
    public ErrorAndWarningControl() {
        InitializeComponent();
    }
}
