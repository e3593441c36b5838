/*
 * Runs replication items in parallel for a source and target database through a fixed pool of
 * workers that share one unbounded job channel. The constructor builds the status log with
 * callbacks that let it number jobs, queue them on the channel or send a job to every worker. It
 * then starts one long-running reader loop per worker and writes a run summary to the log. Each
 * item reports its start through the handler, runs on its worker, and reports its result; the
 * overall outcome comes from the status log.
 */
using Meta.Interfaces;
using ReplicationEngine;
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Threading.Channels;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

public sealed class ReplicationCoordinator
{
    private readonly List<WorkItemExecutor> workers = [];
    private readonly Channel<WorkItemState> jobs = Channel.CreateUnbounded<WorkItemState>();
    private readonly CancellationToken token;
    private readonly ReplicationHandler handler;
    /// <summary>
    /// Starts at -1 so the first number handed out is 0.
    /// </summary>
    private int lastRetryCount = -1;
    private ReplicationEvents replicationEvents;
    private readonly MetadataSource statusLog;

    public ReplicationCoordinator(ReplicationProject project, ReplicationOperation operation,
        ReplicationOptions2 settings, CancellationToken cancellationToken, ReplicationEvents events = null)
    {
        token = cancellationToken;
        // The events must be set before the next lines, since the status log and the handler both
        // read them through GetOptions.
        SetOptions(events ?? new ReplicationEvents());
        ReplicationCallbacks callbacks = new ReplicationCallbacks(EnqueueJobs, AssignRetryCounts, BroadcastJob, project.GetOptions().GetParallelism());
        statusLog = new MetadataSource(0, project, operation, settings, callbacks, GetOptions(), token);

        GetOptions().SetEngine(GetStatusLog());
        handler = new ReplicationHandler(GetOptions(), GetStatusLog());
        // Worker count equals the project's maximum degree of parallelism, the same value passed
        // to the callbacks.
        for (int i = 0; i < project.GetOptions().GetParallelism(); i++)
        {
            WorkItemExecutor worker = new WorkItemExecutor(Guid.NewGuid(), 0, handler, cancellationToken);
            worker.SetPaused(true);
            workers.Add(worker);
            // LongRunning asks the scheduler for a dedicated thread, so a reader loop does not
            // hold a pool thread for the whole run.
            Task.Factory.StartNew(() => RunWorkerAsync(worker), TaskCreationOptions.LongRunning).RunAndForget();
        }

        WriteReport(project, operation, settings);
    }

    private async Task RunWorkerAsync(WorkItemExecutor worker)
    {
        // WaitToReadAsync returns false only once the channel's writer is completed, so each loop
        // otherwise lives as long as the coordinator.
        while (await jobs.Reader.WaitToReadAsync(default))
        {
            // Cancellation is checked only after a wait wakes up, so an idle worker notices it
            // when an item arrives or the channel is completed.
            if (token.IsCancellationRequested)
                break;

            // Several workers can wake for the same item; TryRead lets only one of them take it,
            // and the others go back to waiting.
            if (jobs.Reader.TryRead(out WorkItemState job))
                await ReplicateItemAsync(worker, job);
        }
    }

    private async Task ReplicateItemAsync(WorkItemExecutor worker, WorkItemState job)
    {
        // Both notifications key on the job's retry count, so the start and result records of one
        // run share that number.
        await handler.NotifyItemCompleted(new ItemKey(worker.GetWorkerId(), job.GetRetryCount()));
        ResultTuple result = await worker.ExecuteWorkItem(job);
        await handler.NotifyItemResultAsync(new WorkItemRecord(job.GetRetryCount(), job.GetWorkItemType(), result));
    }

    private Task AssignRetryCounts(IEnumerable<(WorkItemState Job, ReplicationEngine.WorkerConnectivity Connectivity)> a)
    {
        // Runs synchronously and draws from the shared counter, so jobs are numbered 0, 1, 2 and
        // so on in the order given.
        a.ForEach(b => AssignRetryCount(b));
        return Task.CompletedTask;
    }

    private Task EnqueueJobs((WorkItemState Job, ReplicationEngine.WorkerConnectivity Connectivity)[] a)
    {
        return a.ForEachAsync(EnqueueJobAsync);
    }

    private Task BroadcastJob(WorkItemState a)
    {
        // Each worker gets its own copy numbered from the shared counter, so no copy reuses a
        // number already handed out.
        foreach (WorkItemExecutor item in workers)
        {
            WorkItemState a2 = a.Clone();
            a2.SetRetryCount(++lastRetryCount);
            // The next clone is made from this copy, so the count keeps rising across the loop.
            a = a2;
            // Not awaited, so the method returns before any copy has finished running.
            ReplicateItemAsync(item, a).RunAndForget();
        }

        return Task.CompletedTask;
    }

    private void WriteReport(ReplicationProject project, ReplicationOperation operation, ReplicationOptions2 settings)
    {
        IDatabase database = project.GetFirstDatabase();
        IDatabase database2 = project.GetTargetDatabase();
        GetStatusLog().ConsoleWrite(ResourceStrings.GetString(-1948806251), NewLine: true);
        GetStatusLog().ConsoleWrite(ResourceStrings.GetString(-1948806324) + settings.Label, NewLine: true);
        GetStatusLog().ConsoleWrite($"{ResourceStrings.GetString(-1948806279)}{Environment.ProcessId}{ResourceStrings.GetString(-1948806291)}{DateTime.Now.ToString(ResourceStrings.GetString(-1948806298))}{ResourceStrings.GetString(-1948807411)}", NewLine: true);
        StringBuilder stringBuilder = new StringBuilder(1024);
        stringBuilder.AppendLine(ResourceStrings.GetString(-1948806251));
        if (project.GetFilePath().HasContent())
        {
            StringBuilder stringBuilder2 = stringBuilder;
            stringBuilder2.AppendLine($"{ResourceStrings.GetString(-1948806392)}{project.GetFilePath()}");
        }

        StringBuilder stringBuilder3 = stringBuilder;
        stringBuilder3.AppendLine($"{ResourceStrings.GetString(-1948806344)}{database.Description}{ResourceStrings.GetString(-1948806291)}{database.Engine}{ResourceStrings.GetString(-1948806353)}{database.Version}{ResourceStrings.GetString(-1948807411)}");
        StringBuilder stringBuilder4 = stringBuilder;
        stringBuilder4.AppendLine($"{ResourceStrings.GetString(-1948806361)}{database2.Description}{ResourceStrings.GetString(-1948806291)}{database2.Engine}{ResourceStrings.GetString(-1948806353)}{database2.Version}{ResourceStrings.GetString(-1948807411)}");
        int num = GetStatusLog().Project().GetTableCount();
        int num2 = GetStatusLog().Project().GetSelectedTableCount();
        string text = ((num2 == 1) ? ResourceStrings.GetString(-1948804431) : ResourceStrings.GetString(-1948804664));

        // When only some tables are selected, both the selected and total counts are written; when
        // all are, only the total is written, with the singular or plural word chosen by whether
        // the count is 1 (10 of 10 uses the plural form, 3 of 10 uses the selected form).
        stringBuilder.AppendLine((num != num2) ? ($"{ResourceStrings.GetString(-1948806954)}{num2}{ResourceStrings.GetString(-1948806971)}{num}{ResourceStrings.GetString(-1948806921)}") : ($"{ResourceStrings.GetString(-1948806944)}{num}{ResourceStrings.GetString(-1948806353)}{text}{ResourceStrings.GetString(-1948807021)}"));
        stringBuilder.AppendLine(ResourceStrings.GetString(-1948806251));
        StringBuilder stringBuilder5 = stringBuilder;
        stringBuilder5.AppendLine($"{ResourceStrings.GetString(-1948807037)}{project.GetEngineSummary()}{ResourceStrings.GetString(-1948806353)}{operation.Description().ToLowerInvariant()}");
        stringBuilder.AppendLine(ResourceStrings.GetString(-1948806251));
        // The summary is built first and then appended as one entry, so its lines stay together in
        // the log.
        GetStatusLog().ConsoleWrite(stringBuilder.ToString(), NewLine: false);
    }

    public ReplicationEvents GetOptions()
    {
        return replicationEvents;
    }

    public void SetOptions(ReplicationEvents a)
    {
        replicationEvents = a;
    }

    private void AssignRetryCount((WorkItemState Job, WorkerConnectivity Connectivity) a)
    {
        WorkItemState job = a.Job;
        job.SetRetryCount(++lastRetryCount);
    }

    private ValueTask EnqueueJobAsync((WorkItemState Job, WorkerConnectivity Connectivity) a)
    {
        // The channel is unbounded, so this write does not wait for free space.
        return jobs.Writer.WriteAsync(a.Job, default);
    }

    public MetadataSource GetStatusLog()
    {
        return statusLog;
    }

    public Task<ResultTuple> GetStatusAsync()
    {
        return GetStatusLog().Run();
    }
}
