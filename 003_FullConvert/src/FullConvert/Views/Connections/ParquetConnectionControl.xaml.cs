/*
 * Code-behind for the Parquet connection form: its constructor only loads the markup and leaves
 * every setting to the inherited Model.
 */
using FullConvert.ViewModels;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// ParquetConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class ParquetConnectionControl: BaseConnectionControlView
{
    /// <summary>
    /// 方法-ParquetConnectionControl：构造（Parquet 连接控件）
    /// </summary>
    public ParquetConnectionControl()
    {
        InitializeComponent();
    }
}
