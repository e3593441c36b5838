/*
 * Code-behind for the detailed review screen of a planned conversion: the constructor only loads
 * the markup, so it adds no behaviour of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace FullConvert.Views.Conversion;

/// <summary>
/// ConversionDetailedReviewView.xaml 的交互逻辑
/// </summary>
public partial class ConversionDetailedReviewView : UserControl
{
    /// <summary>
    /// 方法-ConversionDetailedReviewView：构造（转换详细复审视图）
    /// </summary>
    public ConversionDetailedReviewView()
    {
        InitializeComponent();
    }
}
