/*
 * Holds every conversion work item in one of three maps keyed by worker id (queued, running and
 * finished) and moves it forward through Enqueue, StartJob and CompleteJob. When a multi-slice
 * item starts, one cloned group entry per group id is added to the running map. That entry moves
 * to finished once no slice of its group is left running or queued. Completing a job adds its
 * slice's record and byte counts to shared totals. The query methods read the three maps live to
 * report counts, percentages and group membership.
 */
namespace FullConvertConsole;

using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extended;
using Util.Extensions;
using Util.Helpers;

public sealed class JobTracker
{
    /// <summary>
    /// Each map takes the key from the job's own worker id, so adding a job whose worker id is
    /// already present replaces the earlier entry instead of adding a second one.
    /// </summary>
    private readonly ConcurrentDictionaryEx<int, WorkItemContext> queuedJobs = new (job => job.GetWorkerId());
    private readonly ConcurrentDictionaryEx<int, WorkItemContext> finishedJobs = new (job => job.GetWorkerId());
    private readonly ConcurrentDictionaryEx<int, WorkItemContext> runningJobs = new (job => job.GetWorkerId());
    /// <summary>
    /// Only stored and returned here; nothing in this class reads it to choose a job.
    /// </summary>
    private int? selectedId;
    /// <summary>
    /// Peak number of active running jobs; StartJob raises it and never lowers it.
    /// </summary>
    private int concurrency;
    /// <summary>
    /// Totals from completed jobs only; GetTotalRecords and GetTotalBytes add running jobs'
    /// progress on top.
    /// </summary>
    private long processedRecords;
    private long processedBytes;
    /// <summary>
    /// groupLock makes the group entry's find-then-add atomic; counterLock makes each
    /// read-add-write of the two totals atomic across concurrent completions.
    /// </summary>
    private readonly Lock groupLock = new ();
    private readonly Lock counterLock = new ();

    // -------------------------------------------------------------------------
    // Public API - Accessors

    public ConcurrentDictionaryEx<int, WorkItemContext> GetRunningJobs() => runningJobs;

    public int GetQueuedCount() => queuedJobs.Count;

    public int GetRunningCount() => GetRunningJobs().Count;

    public int GetFinishedCount() => finishedJobs.Count;

    public IEnumerable<WorkItemContext> GetFlaggedFinishedJobs() => finishedJobs.Values.Where(job => job.HasMultipleSlices());

    public int GetTotalCount() => GetQueuedCount() + GetRunningCount() + GetFinishedCount();

    public int? GetSelectedId() => selectedId;

    public void SetSelectedId(int? id)
    {
        selectedId = id;
    }

    // -------------------------------------------------------------------------
    // Computed statistics

    public int CountDelayedFinished() => finishedJobs.Values.Count(job => job.GetIsCompleted());

    /// <summary>
    /// Multiplies by 100 before dividing so the result is a percent, then Math.Round's default
    /// sends a midpoint to the even neighbour.
    /// </summary>
    public double GetFinishedPercent() => Math.Round(MathSimple.Div(GetFinishedCount() * 100d, GetTotalCount()));

    public int CountActive() => GetRunningJobs().Values.Count(job => !job.IsSlicingDisabled());

    // -------------------------------------------------------------------------
    // Work item queries

    public static WorkItemContext? FindJobById(int id, IReadOnlyDictionary<int, WorkItemContext> jobs) => jobs.GetValueOrDefault(id);

    public WorkItemContext? FindJob(int? id)
    {
        if (!id.HasValue)
        {
            return null;
        }

        // Searches running, then finished, then queued, so an id seen in two maps during a move
        // resolves to its running entry.
        return FindJobById(id.Value, GetRunningJobs()) ?? FindJobById(id.Value, finishedJobs) ?? FindJobById(id.Value, queuedJobs);
    }

    public WorkItemContext? FindByGroupId(int? groupId)
    {
        if (!groupId.HasValue)
        {
            return null;
        }

        // Matches the single-slice-mode entry of the group, which is how StartJob and CompleteJob
        // find the group entry they add and retire.
        return GetRunningJobs().Values.FirstOrDefault(job => job.IsSingleSliceMode() && job.GetJobGroupId() == groupId);
    }

    public WorkItemContext? FindQueuedByParentId(int? groupId)
    {
        if (!groupId.HasValue)
        {
            return null;
        }

        // Searches finished jobs with no run-table filter and returns the first single-slice-mode
        // job of the group.
        return GetFinishedForGroup(null).FirstOrDefault(job => job.GetJobGroupId() == groupId);
    }

    public WorkItemContext? FindFinishedByParentId(int? groupId)
    {
        if (!groupId.HasValue)
        {
            return null;
        }

        return GetRunningJobs().Values.FirstOrDefault(job => job.HasMultipleSlices() && job.GetJobGroupId() == groupId);
    }

    public IEnumerable<WorkItemContext> GetRelatedJobs(int? groupId)
    {
        var id = groupId;
        if (!id.HasValue)
        {
            IEnumerable<WorkItemContext> empty = Array.Empty<WorkItemContext>();
            return empty;
        }
        // The query is deferred, so the maps are read when the caller enumerates it; Union drops a
        // job seen in both maps by the type's equality.
        return GetRunningJobs().Values.Where(running => running.HasMultipleSlices() && running.GetJobGroupId() == id)
                     .Union(finishedJobs.Values.Where(finished => finished.HasMultipleSlices() && finished.GetJobGroupId() == id));
    }

    public int CountRelated(int? groupId)
    {
        if (!groupId.HasValue)
        {
            return 0;
        }

        return finishedJobs.Values.Count(job => job.HasMultipleSlices() && job.GetJobGroupId() == groupId) + GetRunningJobs().Values.Count(job => job.HasMultipleSlices() && job.GetJobGroupId() == groupId);
    }

    /// <summary>
    /// True for a null id; otherwise true only when no multi-slice job of the group is running and
    /// none of the group is queued, which CompleteJob uses to decide the group is done.
    /// </summary>
    public bool CanStartGroup(int? groupId) => !groupId.HasValue || (!GetRunningJobs().Values.Any(job => job.HasMultipleSlices() && job.GetJobGroupId() == groupId) && !queuedJobs.Values.Any(queued => queued.GetJobGroupId() == groupId));

    public bool CanFinishGroup(int? runTableId) => !runTableId.HasValue || (!GetRunningJobs().Values.Any(job => job.HasMultipleSlices() && job.GetRunTableId() == runTableId) && !queuedJobs.Values.Any(queued => queued.GetRunTableId() == runTableId));

    /// <summary>
    /// A null runTableId skips the table filter and returns every finished single-slice-mode job.
    /// </summary>
    public IEnumerable<WorkItemContext> GetFinishedForGroup(int? runTableId) => finishedJobs.Values.Where(job => job.IsSingleSliceMode() && (!runTableId.HasValue || job.GetRunTableId() == runTableId.Value));

    // -------------------------------------------------------------------------
    // Mutations

    public void Reset()
    {
        queuedJobs.Clear();
        GetRunningJobs().Clear();
        finishedJobs.Clear();
        SetSelectedId(null);
        SetProcessedRecords(0L);
        SetProcessedBytes(0L);
    }

    public void Enqueue(WorkItemState workItem)
    {
        var job = new WorkItemContext(workItem);
        // Enqueuing a second item with the same worker id replaces the queued entry.
        queuedJobs.AddOrUpdate(job);
    }

    public void StartJob(int id)
    {
        // Only a queued job can start; an unknown or already running id returns with no change.
        var job = FindJobById(id, queuedJobs);
        if (job == null)
        {
            return;
        }

        // Restarted here, so elapsed time covers running, not waiting in the queue.
        job.Timer.Restart();
        if (job.HasMultipleSlices())
        {
            // Every multi-slice start tries this; only the first slice of a group finds no group
            // entry and adds one.
            AddGroupJob();
        }

        queuedJobs.Remove(id);
        GetRunningJobs().AddOrUpdate(job);

        var type = job.WorkItem.GetWorkItemType();
        // Connect and disconnect items still move to running but never raise the peak.
        if (type != WorkItemType.Connect && type != WorkItemType.Disconnect)
        {
            // Keeps the maximum: a peak of 4 stays 4 with 3 active and becomes 5 with 5 active.
            using var scope = counterLock.EnterScope();
            SetConcurrency(Math.Max(GetConcurrency(), CountActive()));
        }

        void AddGroupJob()
        {
            // Without the lock, two slices of one group starting together could both find no entry
            // and add two group entries.
            using var scope = groupLock.EnterScope();
            if (FindByGroupId(job.GetJobGroupId()) == null)
            {
                var groupItem = job.WorkItem.Clone();
                groupItem.SetRetryCount(Random.Shared.Next());
                var groupJob = new WorkItemContext(groupItem, true);
                groupJob.Timer.Restart();
                // The group entry's total is set to the whole group's record count rather than one
                // slice's.
                groupJob.GetSlice().RecordsTotal = groupJob.GetSlice().RecordsGroup;
                GetRunningJobs().AddOrUpdate(groupJob);
            }
        }
    }

    public WorkItemContext? CompleteJob(int id)
    {
        try
        {
            // Only running jobs complete; any other id returns null with no change.
            var job = FindJobById(id, GetRunningJobs());
            if (job != null)
            {
                job.Timer.Stop();
                // The job leaves running before CanStartGroup is checked. Example: slices A and B
                // of group 7 are running; when A completes, B still runs and the group entry
                // stays; when B completes, no sibling remains and the group entry moves to
                // finished.
                GetRunningJobs().Remove(id);
                finishedJobs.AddOrUpdate(job);
                AddProcessedCounters();

                if (job.HasMultipleSlices() && CanStartGroup(job.GetJobGroupId()))
                {
                    var groupJob = FindByGroupId(job.GetJobGroupId());
                    if (groupJob != null)
                    {
                        groupJob.Timer.Stop();
                        // The group entry is removed by its own worker id, not the slice's.
                        GetRunningJobs().Remove(groupJob.GetWorkerId());
                        finishedJobs.AddOrUpdate(groupJob);
                    }
                }
            }

            return job;

            void AddProcessedCounters()
            {
                var progress = job.GetSlice();
                if (progress == null)
                {
                    return;
                }

                // Values are read outside the lock; only the update to the shared totals is
                // locked. Example: 1000 recorded plus a slice of 250 gives 1250.
                var records = progress.RecordsProcessed;
                var bytes = progress.BytesProcessed;

                using var scope = counterLock.EnterScope();
                SetProcessedRecords(GetProcessedRecords() + records);
                SetProcessedBytes(GetProcessedBytes() + bytes);
            }
        }
        catch (Exception ex)
        {
            // A thrown exception is logged and returns null, the same result as an id that is not
            // running.
            Helper.DebugLog(ex);
            return null;
        }
    }

    public int GetConcurrency() => concurrency;

    public void SetConcurrency(int value)
    {
        concurrency = value;
    }

    // -------------------------------------------------------------------------
    // Record and byte counters

    public long GetProcessedRecords() => processedRecords;

    private void SetProcessedRecords(long value)
    {
        processedRecords = value;
    }

    public long GetProcessedBytes() => processedBytes;

    private void SetProcessedBytes(long value)
    {
        processedBytes = value;
    }

    /// <summary>
    /// Completed totals plus live progress of running jobs, skipping null entries, slicing-disabled
    /// jobs, jobs with a null work item and ImportData items; a job with no slice adds 0.
    /// </summary>
    public long GetTotalRecords() => GetProcessedRecords() + GetRunningJobs().Values.Where(job => job != null && !job.IsSlicingDisabled() && job.WorkItem is
    {
    } item && item.GetWorkItemType() != WorkItemType.ImportData).Sum(job => job.GetSlice()?.RecordsProcessed ?? 0L);

    public long GetTotalBytes() => GetProcessedBytes() + GetRunningJobs().Values.Where(job => job != null && !job.IsSlicingDisabled() && job.WorkItem is
    {
    } item && item.GetWorkItemType() != WorkItemType.ImportData).Sum(job => job.GetSlice()?.BytesProcessed ?? 0L);

    /// <summary>
    /// Returns running, slicing-enabled jobs whose source partition equals the argument.
    /// </summary>
    public IEnumerable<WorkItemContext> GetJobsByWorkItemId(int partition) => GetRunningJobs().Values.Where(job => !job.IsSlicingDisabled() && job.WorkItem.GetSourcePartition() == partition);
}
