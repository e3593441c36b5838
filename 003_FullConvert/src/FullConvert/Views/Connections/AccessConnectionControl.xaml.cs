/*
 * Connection settings control for Access sources, which sets its inherited view model's engine to
 * Access.
 */
namespace FullConvert.Views.Connections;

using Meta;

public partial class AccessConnectionControl : BaseConnectionControlView
{
    public AccessConnectionControl()
    {
        this.InitializeComponent();
        this.Model.Engine = EngineType.Access;
    }
}
