/*
 * Folder connection settings control; it leaves its view model's Engine unset.
 */
namespace FullConvert.Views.Connections;

public partial class FolderConnectionControl : BaseConnectionControlView
{
    public FolderConnectionControl()
    {
        this.InitializeComponent();
    }
}
