/*
 * Code-behind for a generic relational connection form: its only handler asks the inherited Model
 * to fill the database list each time that drop-down opens.
 */
using FullConvert.ViewModels;
using System;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// RelationalConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class RelationalConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-RelationalConnectionControl：构造（关系型连接控件）
    /// </summary>
    public RelationalConnectionControl()
    {
        InitializeComponent();
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        await Model.PopulateDatabasesAsync();
    }
}
