/*
 * Code-behind for a single scheduled task screen; it only loads its XAML.
 */
using System.Windows.Controls;

namespace FullConvert.Views.ScheduledTasks;

public partial class ScheduledTaskView : UserControl
{
    public ScheduledTaskView()
    {
        InitializeComponent();
    }
}
