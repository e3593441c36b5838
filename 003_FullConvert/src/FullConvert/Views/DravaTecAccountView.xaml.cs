/*
 * Code-behind for the account screen; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views;

public partial class DravaTecAccountView : UserControl
{
    public DravaTecAccountView()
    {
        InitializeComponent();
    }
}
