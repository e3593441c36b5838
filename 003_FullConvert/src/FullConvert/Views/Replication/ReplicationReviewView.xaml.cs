/*
 * Loads the replication review markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Replication;

public partial class ReplicationReviewView {
    public ReplicationReviewView() {
        InitializeComponent();
    }
}
