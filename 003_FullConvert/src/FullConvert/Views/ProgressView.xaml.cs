/*
 * Loads the progress view's markup and exposes its DataContext cast to ProgressViewModel.
 */
using FullConvert.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class ProgressView {

    public ProgressView() {
        InitializeComponent();
    }

    private ProgressViewModel Model => (ProgressViewModel)DataContext;
}
