/*
 * Loads the standard progress markup and exposes its DataContext cast to ProgressViewModel.
 */
using FullConvert.ViewModels;
using System.Windows.Controls;
using System.Windows.Threading;
using Util.Extensions;

namespace FullConvert.Views.Progress;

public partial class StandardProgressView {
    public StandardProgressView() {
        InitializeComponent();
    }

    private ProgressViewModel Model => (ProgressViewModel)DataContext;
}
