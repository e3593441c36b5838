/*
 * Code-behind for the Sybase ASA connection form: its only handler asks the inherited Model to
 * fill the database list each time that drop-down opens.
 */
using FullConvert.ViewModels;
using System;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// SybaseAsaConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SybaseAsaConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-SybaseAsaConnectionControl：构造（Sybase ASA 连接控件）
    /// </summary>
    public SybaseAsaConnectionControl()
    {
        InitializeComponent();
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        await Model.PopulateDatabasesAsync();
    }
}
