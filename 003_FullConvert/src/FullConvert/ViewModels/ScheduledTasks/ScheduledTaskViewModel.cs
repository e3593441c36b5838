/*
 * One scheduled task: its name, when it repeats, and the options that become the console
 * arguments (-lg -src -dst -xm -xs -xl -xt) through SchedulerViewModel.BuildArguments. Arguments is
 * rebuilt each time it is read, so it always shows the options as they stand.
 */
using ReactiveUI;
using Util;

namespace FullConvert.ViewModels.ScheduledTasks;

public class ScheduledTaskViewModel : NotifyingModel
{
    private readonly SchedulerViewModel scheduler;
    private string name;
    private SchedulerFrequency frequency = SchedulerFrequency.Daily;
    private DateTime startTime = DateTime.Today.AddDays(1);

    public ScheduledTaskViewModel(SchedulerViewModel scheduler)
    {
        this.scheduler = scheduler;
    }

    public ScheduleOptions Options { get; } = new();

    public string Name { get => name; set => this.RaiseAndSetIfChanged(ref name, value); }

    public SchedulerFrequency Frequency { get => frequency; set => this.RaiseAndSetIfChanged(ref frequency, value); }

    public DateTime StartTime { get => startTime; set => this.RaiseAndSetIfChanged(ref startTime, value); }

    public SchedulerFrequency[] Frequencies { get; } = Enum.GetValues<SchedulerFrequency>().Where(x => x != SchedulerFrequency.Invalid).ToArray();

    public LogSavingStrategy[] LogSavingStrategies { get; } = Enum.GetValues<LogSavingStrategy>();

    public string Arguments => scheduler.BuildArguments(Options);

    public void Save()
    {
        this.RaisePropertyChanged(nameof(Arguments));
        scheduler.ShowList();
    }

    public void Back() => scheduler.ShowList();
}
