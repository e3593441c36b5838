/*
 * Code-behind for the database limit notice control, which only loads its XAML.
 */
namespace FullConvert.Views.Connections;

using System.Windows.Controls;

public partial class DatabaseLimitControl : UserControl
{
    #region Constructors

    public DatabaseLimitControl()
    {
        this.InitializeComponent();
    }

    #endregion
}
