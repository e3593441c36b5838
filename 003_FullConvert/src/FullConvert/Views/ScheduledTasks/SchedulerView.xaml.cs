/*
 * Lists the scheduled jobs; double-clicking the list opens the view model's editor for the active
 * task.
 */
using System.Windows.Controls;
using System.Windows.Input;
using FullConvert.ViewModels.ScheduledTasks;

namespace FullConvert.Views.ScheduledTasks;

public partial class SchedulerView : UserControl
{
    public SchedulerView()
    {
        InitializeComponent();
    }
    
    private SchedulerViewModel Model
        => (SchedulerViewModel) DataContext;
    
    /// <summary>
    /// Double-clicks are ignored when no task is active, so EditTask only runs with a task
    /// selected.
    /// </summary>
    private void TaskList_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
        if (Model.ActiveTask == null)
            return;

        Model.EditTask();
    }
}
