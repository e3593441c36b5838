/*
 * CSV connection settings control; it leaves its view model's Engine unset.
 */
namespace FullConvert.Views.Connections;

public partial class CsvConnectionControl : BaseConnectionControlView
{
    public CsvConnectionControl()
    {
        this.InitializeComponent();
    }
}
