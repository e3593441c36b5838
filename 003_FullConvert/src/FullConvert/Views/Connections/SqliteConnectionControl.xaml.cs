/*
 * Code-behind for the SQLite connection form: the constructor loads the markup, then sets the
 * inherited Model to the Sqlite engine.
 */
using FullConvert.ViewModels;
using Meta;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// SqliteConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SqliteConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-SqliteConnectionControl：构造（SQLite 连接控件）
    /// </summary>
    public SqliteConnectionControl()
    {
        InitializeComponent();
        Model.Engine = EngineType.SQLite;
    }
}
