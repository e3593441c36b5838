/*
 * Loads the general replication review markup; there is no other logic.
 */
using System.Windows.Controls;

namespace FullConvert.Views.Replication;

public partial class ReplicationGeneralReviewView {
    public ReplicationGeneralReviewView() {
        InitializeComponent();
    }
}
