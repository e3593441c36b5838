/*
 * File connection settings control whose SetVisibility hands the chosen components to the view
 * model, which shows or hides them.
 */
namespace FullConvert.Views.Connections;

using ViewModels;

public partial class FileConnectionControl : BaseConnectionControlView
{
    public FileConnectionControl()
    {
        this.InitializeComponent();
    }

    public void SetVisibility(FileConnectionComponents components)
    {
        this.Model.SetComponentVisibility(components);
    }
}
