/*
 * Db2 connection settings control; it leaves its view model's Engine unset.
 */
namespace FullConvert.Views.Connections;

public partial class Db2ConnectionControl : BaseConnectionControlView
{
    public Db2ConnectionControl()
    {
        this.InitializeComponent();
    }
}
