/*
 * Code-behind for the VistaDB connection form: a caller passes a FileConnectionComponents value to
 * SetVisibility, which hands it straight to the inherited Model's SetComponentVisibility.
 */
using FullConvert.ViewModels;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// VistaDbConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class VistaDbConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-VistaDbConnectionControl：构造（VistaDB 连接控件）
    /// </summary>
    public VistaDbConnectionControl()
    {
        InitializeComponent();
    }

    /// <summary>
    /// 方法-SetVisibility：设置组件可见性
    /// </summary>
    /// <param name="components">文件连接组件</param>
    public void SetVisibility(FileConnectionComponents components)
    {
        Model.SetComponentVisibility(components);
    }
}
