/*
 * Code-behind for the Oracle connection form: its constructor only loads the markup, and unlike
 * several sibling forms it sets no engine on the inherited Model.
 */
using FullConvert.ViewModels;
using Meta;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// OracleConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class OracleConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-OracleConnectionControl：构造（Oracle 连接控件）
    /// </summary>
    public OracleConnectionControl()
    {
        InitializeComponent();
    }
}
