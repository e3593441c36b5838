/*
 * LocalDB connection settings control that sets Engine after InitializeComponent, on the view
 * model that the base constructor already created.
 */
using Meta;

namespace FullConvert.Views.Connections
{
    /// <summary>
    /// Interaction logic for LocalDbConnectionControl.xaml
    /// </summary>
    public partial class LocalDbConnectionControl
    {
        public LocalDbConnectionControl()
        {
            InitializeComponent();
            Model.Engine = EngineType.LocalDb;
        }
    }
}
