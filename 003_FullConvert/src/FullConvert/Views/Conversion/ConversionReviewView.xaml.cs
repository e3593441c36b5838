/*
 * Code-behind for the conversion review screen; it only loads the markup declared with it.
 */
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views.Conversion;

public partial class ConversionReviewView : UserControl
{
    public ConversionReviewView()
    {
        InitializeComponent();
    }
}
