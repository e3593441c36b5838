/*
 * Excel connection settings control; it leaves its view model's Engine unset.
 */
namespace FullConvert.Views.Connections;

public partial class ExcelConnectionControl : BaseConnectionControlView
{
    public ExcelConnectionControl()
    {
        this.InitializeComponent();
    }
}
