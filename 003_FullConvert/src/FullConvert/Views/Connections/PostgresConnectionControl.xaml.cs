/*
 * Drives the PostgreSQL connection form. Opening the database drop-down asks the inherited Model
 * to fill its database list. Three browse buttons each pick one SSL file through a shared helper,
 * which writes the chosen path into Model.PostgresInfo.Ssl and then refreshes the matching text
 * box.
 */
using FullConvert.ViewModels;
using Meta;
using System;
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views.Connections;

/// <summary>
/// PostgresConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class PostgresConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-PostgresConnectionControl：构造（PostgreSQL 连接控件）
    /// </summary>
    public PostgresConnectionControl()
    {
        InitializeComponent();
    }

    private async void ComboBox_OnDropDownOpened(object? sender, EventArgs e)
    {
        await Model.PopulateDatabasesAsync();
    }

    private void OpenSslCaCertificateFileBrowser(object sender, RoutedEventArgs e)
    {
        ProcesFileBrowser(TbCaCertificateFile, x =>
        {
            Model.PostgresInfo.Ssl.CaCertificateFile = x;
        });
    }

    private void OpenSslCertificateFileBrowser(object sender, RoutedEventArgs e)
    {
        ProcesFileBrowser(TbCertificateFile, x =>
        {
            Model.PostgresInfo.Ssl.CertificateFile = x;
        });
    }

    private void OpenSslKeyFileBrowser(object sender, RoutedEventArgs e)
    {
        ProcesFileBrowser(TbKeyFile, x =>
        {
            Model.PostgresInfo.Ssl.KeyFile = x;
        });
    }

    /// <summary>
    /// The dialog starts from the text box's current text, and nothing changes when it returns
    /// false.
    /// </summary>
    private static void ProcesFileBrowser(TextBox control, Action<string> onChange)
    {
        var file = control.Text;
        // OpenFile takes the path by ref, so after it returns true, file holds the newly chosen
        // path.
        if (AppHelpers.OpenFile(ref file, StringResources.GetString(-1029269103)))
        {
            onChange.Invoke(file);
            // The path was written to the model rather than to the box, so the binding target is
            // refreshed from its source; if the box has no binding, this step is skipped.
            control.GetBindingExpression(TextBox.TextProperty)?.UpdateTarget();
        }
    }
}
