/*
 * Code-behind for the connection help panel, which only loads its XAML.
 */
namespace FullConvert.Views.Connections;

using System.Windows.Controls;

public partial class ConnectionHelpView : UserControl
{
    public ConnectionHelpView()
    {
        this.InitializeComponent();
    }
}
