/*
 * Code-behind for the main shell window, which hands its lifecycle to the view model held in
 * DataContext. When the window loads, it starts the model's asynchronous startup without awaiting
 * it. When the window closes, it tells the model to close the project.
 */
namespace FullConvert.Views;

using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Util.Extensions;

public partial class ApplicationView : IApplicationShell
{
    #region Constructors

    public ApplicationView()
    {
        this.InitializeComponent();
        this.Closing += this.ApplicationView_Closing;
    }

    #endregion

    #region Properties

    /// <summary>
    /// The cast throws if DataContext holds any other type when Loaded or Closing fires.
    /// </summary>
    public ViewModels.ApplicationViewModel Model =>
        (ViewModels.ApplicationViewModel)this.DataContext;

    #endregion

    #region Methods

    private void MainView_OnLoaded(object sender, RoutedEventArgs e)
    {
        this.Model.OnLoadAsync(this).RunAndForget();
    }

    private void ApplicationView_Closing(object sender, CancelEventArgs e)
    {
        // This handler never sets e.Cancel, so it cannot stop the window from closing.
        this.Model.CloseProject();
    }

    #endregion
}
