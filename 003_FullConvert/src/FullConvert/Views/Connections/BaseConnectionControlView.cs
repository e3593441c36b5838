/*
 * Base for the per-source connection controls. Each instance owns a new connection view model and
 * makes it the DataContext for derived XAML bindings.
 */
namespace FullConvert.Views.Connections;

using System.Windows.Controls;

public class BaseConnectionControlView : UserControl
{
    #region Constructors

    public BaseConnectionControlView()
    {
        this.DataContext = this.Model;
    }

    #endregion

    #region Properties

    /// <summary>
    /// The initializer runs before the constructor body, so Model is never null when it is
    /// assigned.
    /// </summary>
    public ViewModels.ConnInfoViewModel Model { get; } = new();

    #endregion
}
