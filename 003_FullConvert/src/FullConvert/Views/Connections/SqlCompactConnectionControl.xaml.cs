/*
 * Code-behind for the SQL Compact connection form: the constructor loads the markup, then sets the
 * inherited Model's engine to SqlServerCompact.
 */
using FullConvert.ViewModels;
using Meta;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// SqlCompactConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SqlCompactConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-SqlCompactConnectionControl：构造（SQL Compact 连接控件）
    /// </summary>
    public SqlCompactConnectionControl()
    {
        InitializeComponent();
        Model.Engine = EngineType.SQLCE;
    }
}
