/*
 * Sets the inherited Model to the SqlServer engine and fills the database list when that drop-down
 * opens, showing a wait cursor while the fetch is awaited.
 */
using FullConvert.ViewModels;
using Meta;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace FullConvert.Views.Connections;

/// <summary>
/// SqlAzureConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SqlAzureConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// Guards against overlapping fetches, because a second opening during an awaited fetch returns
    /// at once.
    /// </summary>
    private bool isPopulatingDatabaseInstances;
    /// <summary>
    /// 方法-SqlAzureConnectionControl：构造（SQL Azure 连接控件）
    /// </summary>
    public SqlAzureConnectionControl()
    {
        InitializeComponent();
        Model.Engine = EngineType.SQLServer;
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        if (isPopulatingDatabaseInstances)
        {
            return;
        }

        isPopulatingDatabaseInstances = true;
        var control = (ComboBox)sender!;
        control.Cursor = Cursors.Wait;
        try
        {
            await Model.PopulateDatabasesAsync();
        }
        finally
        {
            // Reset in finally so that a failed fetch still restores the cursor and lets the next
            // opening try again.
            control.Cursor = Cursors.Arrow;
            isPopulatingDatabaseInstances = false;
        }
    }
}
