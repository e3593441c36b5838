/*
 * Code-behind for the script-file connection form: a caller passes a FileConnectionComponents
 * value to SetVisibility, which hands it straight to the inherited Model's SetComponentVisibility.
 */
using FullConvert.ViewModels;
using System.Windows;

namespace FullConvert.Views.Connections;

/// <summary>
/// ScriptFileConnectionControl.xaml 的交互逻辑
/// </summary>
public partial class ScriptFileConnectionControl : BaseConnectionControlView
{
    /// <summary>
    /// 方法-ScriptFileConnectionControl：构造（脚本文件连接控件）
    /// </summary>
    public ScriptFileConnectionControl()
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
