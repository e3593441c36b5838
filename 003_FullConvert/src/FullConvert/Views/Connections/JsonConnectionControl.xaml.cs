/*
 * JSON connection settings control; it leaves its view model's Engine unset.
 */
namespace FullConvert.Views.Connections;

public partial class JsonConnectionControl : BaseConnectionControlView
{
    public JsonConnectionControl()
    {
        this.InitializeComponent();
    }
}
