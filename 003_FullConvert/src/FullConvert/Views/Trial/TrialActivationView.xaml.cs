/*
 * Code-behind for the trial sign-up form. On load it registers itself as the view model's
 * ActiveView, and pressing Return in the first name, last name or email box starts the trial.
 */
namespace FullConvert.Views.Trial;

/// <summary>
/// Interaction logic for TrialActivationView.xaml
/// </summary>
public partial class TrialActivationView
{
    public TrialActivationView()
    {
        InitializeComponent();
    }
    
    public FullConvert.ViewModels.Trial.TrialActivationViewModel Model => 
        (FullConvert.ViewModels.Trial.TrialActivationViewModel) DataContext;

    private void UserControl_Loaded(object sender, System.Windows.RoutedEventArgs e) =>
        Model.ActiveView = this;

    private void UserData_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
    {
        if (e.Key == System.Windows.Input.Key.Return)
        {
            e.Handled = true;
            // Marking the key handled stops the text box from also acting on Return. The
            // StartTrial task goes to RunAndForget and is not awaited here.
            Util.Extensions.TaskExtensions.RunAndForget(Model.StartTrial());
        }
    }
}
