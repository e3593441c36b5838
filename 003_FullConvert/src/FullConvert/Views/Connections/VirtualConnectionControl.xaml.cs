/*
 * Code-behind for the virtual connection form: its only handler asks the inherited Model to fill
 * the database list each time that drop-down opens.
 */
using FullConvert.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views.Connections;

/// <summary>
/// VirtualConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class VirtualConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-VirtualConnectionControl：构造（虚拟连接控件）
    /// </summary>
    public VirtualConnectionControl()
    {
        InitializeComponent();
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        await Model.PopulateDatabasesAsync();
    }
}
