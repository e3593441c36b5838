/*
 * Code-behind for the general review screen of a planned conversion: the constructor only loads
 * the markup and adds no behaviour.
 */
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views.Conversion;

/// <summary>
/// ConversionGeneralReviewView.xaml 的交互逻辑
/// </summary>
public partial class ConversionGeneralReviewView : UserControl
{
    /// <summary>
    /// 方法-ConversionGeneralReviewView：构造（转换概要复审视图）
    /// </summary>
    public ConversionGeneralReviewView()
    {
        InitializeComponent();
    }
}
