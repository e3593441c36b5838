/*
 * Connection control that sets its inherited view model's engine to EngineType.Unknown after
 * loading its XAML layout.
 */
using Meta;

namespace FullConvert.Views.Connections
{
    /// <summary>
    /// Interaction logic for NotImplementedConnectionControl.xaml
    /// </summary>
    public partial class NotImplementedConnectionControl
    {
        public NotImplementedConnectionControl()
        {
            InitializeComponent();
            Model.Engine = EngineType.Unknown;
        }
    }
}
