/*
 * Loads the ODBC connection form, sets its inherited Model to the Odbc engine, and asks the Model
 * to fetch the data source name list whenever that drop-down opens.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;
using Meta;

namespace FullConvert.Views.Connections;

/// <summary>
/// OdbcConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class OdbcConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-OdbcConnectionControl：构造（ODBC 连接控件）
    /// </summary>
    public OdbcConnectionControl()
    {
        InitializeComponent();
        Model.Engine = EngineType.ODBC;
    }

    private void Dsn_OnDropDownOpened(object? sender, EventArgs e)
    {
        // This runs on every opening, not once, so the list is fetched again each time.
        Model.FetchDsnList();
    }
}
