/*
 * The scheduled-tasks screen, written from its callers (ApplicationViewModel, SchedulerView): a list
 * of tasks, one of them active. Double-clicking the list or EditTask opens the active task's own
 * screen through the shell; NewTask adds a task and opens it. Each task builds the console command
 * line that runs its project, from the shell's GetTaskParameters.
 */
using System.Collections.ObjectModel;
using ReactiveUI;

namespace FullConvert.ViewModels.ScheduledTasks;

public class SchedulerViewModel : NotifyingModel
{
    private readonly ApplicationViewModel main;
    private ScheduledTaskViewModel activeTask;

    public SchedulerViewModel(ApplicationViewModel main)
    {
        this.main = main;
    }

    public ObservableCollection<ScheduledTaskViewModel> Tasks { get; } = [];

    public ScheduledTaskViewModel ActiveTask
    {
        get => activeTask;
        set => this.RaiseAndSetIfChanged(ref activeTask, value);
    }

    public void NewTask()
    {
        var task = new ScheduledTaskViewModel(this);
        Tasks.Add(task);
        ActiveTask = task;
        EditTask();
    }

    public void EditTask() => main.EditScheduledTask(ActiveTask);

    public void DeleteTask()
    {
        if (ActiveTask is null) return;
        Tasks.Remove(ActiveTask);
        ActiveTask = null;
    }

    public void Back() => main.ShowWelcome();

    internal void ShowList() => main.ShowScheduler();

    internal string BuildArguments(ScheduleOptions options) => main.GetTaskParameters(options).ToString();
}
