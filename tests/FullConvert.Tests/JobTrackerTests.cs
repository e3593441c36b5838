extern alias engine004;

using engine004::ReplicationEngine.WorkItems;
using Xunit;

/// <summary>
/// JobTracker is what the progress screens and ReplicationRunner read while a conversion runs: the
/// work items of a sliced table run under one group item that stands for the table.
/// </summary>
public class JobTrackerTests
{
    private static WorkItem2 Slice(int attempt, int jobGroup)
    {
        var item = new WorkItem2 { Type = WorkItemType.ExportData };
        item.SetAttempt(attempt);
        item.SetSourceId(jobGroup);
        item.SetTargetId(0);
        return item;
    }

    [Fact]
    public void GroupItemOfASlicedTableRunsUntilItsLastSliceFinishes()
    {
        var tracker = new JobTracker();
        tracker.Enqueue(Slice(1, 7));
        tracker.Enqueue(Slice(2, 7));

        tracker.Start(1);
        tracker.Start(2);

        // Two slices and the one group item that the first Start created.
        Assert.Equal(3, tracker.RunningCount());
        Assert.NotNull(tracker.FindFirstByParent(7));
        Assert.Equal(2, tracker.PeakRunning());

        tracker.Finish(1);
        Assert.NotNull(tracker.FindFirstByParent(7));

        tracker.Finish(2);
        Assert.Null(tracker.FindFirstByParent(7));
        Assert.Equal(0, tracker.RunningCount());
        // The group item is completed with the slices; only it counts as a finished table.
        Assert.Single(tracker.GetCompletedByParent(null));
        Assert.Equal(100, tracker.PercentCompleted());
    }

    [Fact]
    public void FinishedItemsKeepTheirRowsInTheRunTotal()
    {
        var tracker = new JobTracker();
        tracker.Enqueue(Slice(1, 3));
        tracker.Start(1);
        tracker.FindById(1).ApplyStatus(new TransferStatus { RecordsProcessed = 40, BytesProcessed = 400 });
        Assert.Equal(40, tracker.RecordsProcessed);

        tracker.Finish(1);

        Assert.Equal(40, tracker.RecordsProcessed);
        Assert.Equal(400, tracker.TotalBytesProcessed());
    }
}
