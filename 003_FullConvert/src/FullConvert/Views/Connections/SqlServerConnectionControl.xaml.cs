/*
 * Sets the inherited Model to the SqlServer engine and handles two drop-downs. Opening the
 * database list awaits Model.PopulateDatabasesAsync under a wait cursor. Opening the server list
 * closes it, runs Model.PopulateNetworkInstances on a thread-pool thread, then opens it again.
 */
using FullConvert.ViewModels;
using Meta;
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace FullConvert.Views.Connections;

/// <summary>
/// SqlServerConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class SqlServerConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// Set while a database fetch is awaited so that a repeat opening does not start a second
    /// fetch; it is cleared in finally.
    /// </summary>
    private bool isPopulatingDatabaseInstances;
    private bool isPopulatingServerInstances;
    /// <summary>
    /// 方法-SqlServerConnectionControl：构造（SQL Server 连接控件）
    /// </summary>
    public SqlServerConnectionControl()
    {
        InitializeComponent();
        Model.Engine = EngineType.SQLServer;
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        var control = (ComboBox)sender!;
        if (!isPopulatingDatabaseInstances)
        {
            isPopulatingDatabaseInstances = true;
            control.Cursor = Cursors.Wait;
            try
            {
                await Model.PopulateDatabasesAsync();
            }
            finally
            {
                control.Cursor = Cursors.Arrow;
                isPopulatingDatabaseInstances = false;
            }
        }
    }

    private async void Server_OnDropDownOpened(object? sender, EventArgs e)
    {
        var control = (ComboBox)sender!;
        if (!isPopulatingServerInstances)
        {
            isPopulatingServerInstances = true;
            // The list is closed while the scan runs and reopened in finally, whether or not the
            // scan throws.
            control.IsDropDownOpen = false;
            control.Cursor = Cursors.Wait;
            try
            {
                // Task.Run keeps the UI thread free during the scan, and the await resumes on the
                // UI thread, so the cursor and drop-down are changed there.
                await Task.Run(() => Model.PopulateNetworkInstances());
            }
            finally
            {
                control.Cursor = Cursors.Arrow;
                control.IsDropDownOpen = true;
            }
        }
    }
}
