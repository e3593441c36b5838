/*
 * Code-behind for the connection editing control, which only loads its XAML layout.
 */
namespace FullConvert.Views.Connections;

using System.Windows.Controls;

public partial class ConnectionEditView : UserControl
{
    #region Constructors

    public ConnectionEditView()
    {
        this.InitializeComponent();
    }

    #endregion
}
