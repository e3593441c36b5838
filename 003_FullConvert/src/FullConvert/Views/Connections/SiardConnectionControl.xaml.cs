/*
 * Code-behind for the SIARD connection form: its constructor only loads the markup and sets no
 * engine on the inherited Model.
 */
using FullConvert.ViewModels;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// SiardConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SiardConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-SiardConnectionControl：构造（SIARD 连接控件）
    /// </summary>
    public SiardConnectionControl()
    {
        InitializeComponent();
    }
}
