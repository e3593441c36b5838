/*
 * What JobTracker keeps of one queued work item (WorkItem2) while it waits, runs and finishes: the
 * item itself (Definition), a timer of its run, the last progress figures its worker reported, and
 * whether it failed. A slice of a sliced table is a group member: its job group id
 * is the WorkItem2 source id. The group item (made by JobTracker from a member's clone) stands for
 * the whole table while its slices run and sums their figures.
 */
#nullable disable

using System.Diagnostics;

public sealed class WorkItem
{
    private readonly bool isGroup;
    private ProgressStats progressStats;
    private bool failed;

    public WorkItem(WorkItem2 definition, bool isGroup = false)
    {
        Definition = definition;
        this.isGroup = isGroup;
        // The group item sums its slices' figures into its own stats from the start.
        if (isGroup)
        {
            progressStats = new TableStats { IdJobGroup = definition.GetSourceId(), IdRunTable = definition.GetTargetId() ?? 0 };
        }
    }

    public WorkItem2 Definition { get; }

    public Stopwatch Timer { get; } = new();

    /// <summary>The key JobTracker files the item under: its attempt number.</summary>
    public int GetAttempt() => Definition.GetAttempt();

    /// <summary>
    /// True for the group item that stands for all slices of one job group. It only sums its
    /// slices' figures, so JobTracker leaves it out of the running counts and the row totals.
    /// </summary>
    public bool IsGroupItem() => isGroup;

    /// <summary>
    /// An item that stands for a whole piece of work: the group item of a sliced table, or an item
    /// that belongs to no group; the slices themselves are not. The completed items of this kind
    /// hold every table's final figures once each.
    /// </summary>
    public bool IsTopLevel() => isGroup || !IsGroupMember();

    public bool HasFailed() => failed;

    public void SetFailed(bool value) => failed = value;

    public int? GetJobGroupId() => Definition.GetSourceId();

    public int? GetTableIndex() => Definition.GetTargetId();

    /// <summary>A slice that belongs to a job group; the group item itself is not a member.</summary>
    public bool IsGroupMember() => !isGroup && GetJobGroupId().HasValue;

    public bool IsStarted() => Timer.IsRunning;

    public ProgressStats GetProgressStats() => progressStats;

    public TableStats GetTableStats() => progressStats as TableStats;

    /// <summary>Keeps the figures the worker reported last.</summary>
    public void ApplyStatus(ProgressStats status) => progressStats = status;
}
