/*
 * Window that hosts dialog content: once loaded, it centres itself over the main window and
 * registers itself as Model.ActiveView.
 */
using FullConvert.ViewModels;
using System.Windows;

namespace FullConvert.Views;

public partial class ContentDialogView : Window
{
    /// <summary>
    /// 方法-ContentDialogView：构造（ContentDialog 外壳视图）
    /// </summary>
    public ContentDialogView()
    {
        InitializeComponent();
    }

    private ContentDialogViewModel Model => (ContentDialogViewModel)DataContext;
   
    private void ContentDialogView_OnLoaded(object sender, RoutedEventArgs e)
    {
        var MainWindow = Application.Current.MainWindow;
        // This needs ActualWidth, which is known only after layout. For example, a main window at
        // Left 100 that is 1000 wide, with a 400-wide dialog, gives Left 400.
        Left = MainWindow.Left + (MainWindow.Width - ActualWidth) / 2;
        Top = MainWindow.Top + (MainWindow.Height - ActualHeight) / 2;

        Model.ActiveView = this;
    }
}
