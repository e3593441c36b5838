/*
 * Connection control that hosts content below a favorites button, and opens that button's context
 * menu when the button is clicked.
 */
namespace FullConvert.Views.Connections;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

public partial class ConnectionControlView : UserControl
{
    #region Constructors

    public ConnectionControlView()
    {
        this.InitializeComponent();
    }

    #endregion

    private void FavoritesButton_Click(object sender, RoutedEventArgs e)
    {
        // Clicks raised by anything other than a Button are ignored.
        if(sender is not Button button) return;

        // Relies on the button having a ContextMenu, as the XAML gives it; without one, the next
        // line would throw.
        var contextMenu = button.ContextMenu!;
        contextMenu.IsEnabled = true;
        // Anchoring the menu to the button opens it directly below the button instead of at the
        // mouse position.
        contextMenu.PlacementTarget = button;
        contextMenu.Placement = PlacementMode.Bottom;
        contextMenu.IsOpen = true;
    }
}
