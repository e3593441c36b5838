/*
 * Loads the detailed replication review markup; Model casts the DataContext to
 * ReplicationReviewViewModel and throws if it holds another type.
 */
using FullConvert.ViewModels.Replication;
using System.Windows.Controls;
using MessageBox = System.Windows.MessageBox;

namespace FullConvert.Views.Replication;

public partial class ReplicationDetailedReviewView {
    public ReplicationDetailedReviewView() {
        InitializeComponent();
    }

    private ReplicationReviewViewModel Model => (ReplicationReviewViewModel)DataContext;
}
