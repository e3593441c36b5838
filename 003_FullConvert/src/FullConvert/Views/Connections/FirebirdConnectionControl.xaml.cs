/*
 * Firebird connection settings control that sets Engine after InitializeComponent, on the view
 * model that the base constructor already created.
 */
using Meta;

namespace FullConvert.Views.Connections
{
    /// <summary>
    /// Interaction logic for FirebirdConnectionControl.xaml
    /// </summary>
    public partial class FirebirdConnectionControl
    {
        public FirebirdConnectionControl()
        {
            InitializeComponent();
            Model.Engine = EngineType.Firebird;
        }
    }
}
