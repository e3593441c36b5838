/*
 * Input box window that, once loaded, centers itself over the application's main window, registers
 * itself with its view model and focuses its text box.
 */
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class InputBoxView : Window
{
    /// <summary>
    /// This must be set before the window loads, because the Loaded handler dereferences it.
    /// </summary>
    public InputBoxViewModel Model;

    public InputBoxView()
    {
        InitializeComponent();
    }

    private void InputBoxView_OnLoaded(object sender, RoutedEventArgs e)
    {
        var parent = Application.Current.MainWindow;
        // Without a main window the handler returns early, so the model never gets this view and
        // the text box keeps no focus.
        if (parent == null)
        {
            return;
        }
        // For example, a main window at left 100 and 800 wide, with a 300-wide box, gives a left
        // of 100 + 250 = 350.
        Left = parent.Left + (parent.Width - ActualWidth) / 2;
        Top = parent.Top + (parent.Height - ActualHeight) / 2;
        Model.ActiveView = this;
        TextBox.Focus();
    }
}
