/*
 * Code-behind for the activation code entry control, which only loads its XAML-defined text box.
 */
namespace FullConvert.Views;

using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

public partial class ActivateCodeView : UserControl
{
    #region Constructors

    public ActivateCodeView()
    {
        this.InitializeComponent();
    }

    #endregion
}
