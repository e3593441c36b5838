/*
 * The run's listener and store that MetadataSource and MetadataLoader report to.
 * ReplicationEvents is the console's implementation: the stage, work-item and record calls are its
 * members. The console shows no progress bar and keeps no history of runs, so the progress counts
 * and the run record have default bodies that keep nothing.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using FullConvertConsole;

public interface DataSource
{
    Task<IEnumerable<WorkItemState>> ListWorkItemsAsync(params WorkItemType[] types);

    Task<ProgressStage[]> GetStagesAsync(Func<ProgressStage[]> stages);

    Task NotifyStageBeforeAsync(ProgressStageHolder holder);

    Task NotifyStageAfterAsync(ProgressReport report);

    Task OnRecordsChanged(ReplicationTable[] tables);

    void ForwardGkEvent(ReplicationRecord record);

    void ForwardVyEvent(ExtendedStringRecord record);

    void ForwardGfEvent(StatusRecord record);

    /// <summary>
    /// Stores the record of a finished run.
    /// </summary>
    Task SaveProjectRunAsync(ProjectRunRecord record) => Task.CompletedTask;

    /// <summary>
    /// Starts the progress count anew with the given number of items.
    /// </summary>
    void Reinitialize(int count) { }

    void AddExpectedSteps(int steps) { }

    void IncreaseMaximum(int count) { }

    void ProgressBar_SetRange(int count) { }

    void SetTotalCount(int count) { }

    void SetSchemaCount(int count) { }

    void JobsIncrement(int count) { }

    void ReportQueuedWorkItems(int count) { }

    /// <summary>
    /// Shows the progress counted so far.
    /// </summary>
    Task OnUpdateProgressAsync() => Task.CompletedTask;

    /// <summary>
    /// Receives a SQL Server index that is not created with the tables (the descriptor's Alias
    /// holds its statement).
    /// </summary>
    void AddSpIndex(TableDescriptor descriptor) { }
}
