/*
 * Runs table copy work on a fixed pool of background workers that pull items from one shared
 * unbounded channel. The constructor builds the runner and a gateway around a shared handler,
 * starts one long-running read loop per worker, and then writes a run header to the job log. The
 * runner receives three callbacks. AssignAttempts numbers items from a shared counter,
 * EnqueueAsync writes them to the channel, and DistributeChunks sends numbered clones straight to
 * every worker without using the channel.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Threading.Channels;
using System.Threading.Tasks;

using Meta.Interfaces;

using ReplicationEngine;

using Util.Extensions;

public sealed class TableReplicator {
    private readonly CancellationToken token;
    private readonly StoreGateway gateway;
    private readonly List<DataContext> workers = [];
    /// <summary>
    /// Unbounded, so writes never wait for room; all read loops compete for items, and each item is
    /// read by only one worker.
    /// </summary>
    private readonly Channel<WorkItem2> queue = Channel.CreateUnbounded<WorkItem2>();
    /// <summary>
    /// Starts at -1 because every use pre-increments, so the first number handed out is 0.
    /// </summary>
    private int attempt = -1;
    private ReplicationHandler settings;
    private readonly ReplicationRunner job;
    public TableReplicator(ReplicationProject3 param, ReplicationOperation operation, ConversionRequest frmConsoleSet, CancellationToken mainToken, ReplicationHandler? beginProcessStat = null) {
        token = mainToken;
        // The handler must be set before the runner and gateway are built, since both receive
        // GetSettings(); a null argument falls back to a new handler.
        SetSettings(beginProcessStat ?? new ReplicationHandler());
        var handle = new WorkItemHandlers(EnqueueAsync, AssignAttempts, DistributeChunks, param.GetProjectSettings().GetRowLimit());
        job = new ReplicationRunner(0, param, operation, frmConsoleSet, handle, GetSettings(), token);
        // The handler is linked to the runner only once the runner exists, and the gateway is
        // created after that with both.
        GetSettings().SetContext(GetJob());
        gateway = new StoreGateway(GetSettings(), GetJob());
        // One worker per configured count; with a count of 0 no read loop starts, and
        // DistributeChunks sends nothing.
        for (int index = 0; index < param.GetProjectSettings().GetRowLimit(); index++) {
            var threadItem = new DataContext(Guid.NewGuid(), 0, gateway, mainToken);
            threadItem.SetActive(true);
            workers.Add(threadItem);
            // The started task is not awaited; each loop runs until its channel wait returns false
            // or it sees cancellation.
            Task.Factory.StartNew(() => ReadLoopAsync(threadItem), TaskCreationOptions.LongRunning).RunAndForget();
        }
        WriteReport();

        // Writes the header in two parts: three lines written with true, then one buffered block
        // written with false.
        void WriteReport() {
            IDatabase source = param.GetFirstDatabase();
            IDatabase destination = param.GetPrimaryDatabase();
            string separator = StringResources.GetString(-1029263123);
            string fieldSeparator = StringResources.GetString(-1029262523);
            string valueSeparator = StringResources.GetString(-1029262457);
            string lineEnd = StringResources.GetString(-1029243975);
            GetJob().WriteLine(separator, true);
            GetJob().WriteLine(StringResources.GetString(-1029262550) + frmConsoleSet.GetAppName(), true);
            GetJob().WriteLine($"{StringResources.GetString(-1029262511)}{Environment.ProcessId}{fieldSeparator}{DateTime.Now.ToString(StringResources.GetString(-1029262468))}{lineEnd}", true);

            var report = new StringBuilder(1024);
            report.AppendLine(separator);
            // The fallback-name line is added only when that name has content.
            if (param.GetFallbackName().HasContent()) {
                report.AppendLine($"{StringResources.GetString(-1029262490)}{param.GetFallbackName()}");
            }
            report.AppendLine($"{StringResources.GetString(-1029262442)}{source.Description}{fieldSeparator}{source.Engine}{valueSeparator}{source.Version}{lineEnd}");
            report.AppendLine($"{StringResources.GetString(-1029262401)}{destination.Description}{fieldSeparator}{destination.Engine}{valueSeparator}{destination.Version}{lineEnd}");

            int completeTable = GetJob().GetProject().GetTableCount();
            int allTable = GetJob().GetProject().CountSelectedTables();
            // For example, 3 of 5 selected gives the form showing both counts, while 5 of 5 gives
            // the single-count form; the extra wording depends on whether allTable is 1.
            string mes = allTable == 1 ? StringResources.GetString(-1029261199) : StringResources.GetString(-1029260603);
            report.AppendLine(completeTable != allTable
                ? $"{StringResources.GetString(-1029262420)}{allTable}{StringResources.GetString(-1029262371)}{completeTable}{StringResources.GetString(-1029262385)}"
                : $"{StringResources.GetString(-1029262338)}{completeTable}{valueSeparator}{mes}{StringResources.GetString(-1029262357)}");

            report.AppendLine(separator);
            report.AppendLine($"{StringResources.GetString(-1029262821)}{param.BuildEngineSummary()}{valueSeparator}{operation.Description().ToLowerInvariant()}");
            report.AppendLine(separator);
            GetJob().WriteLine(report.ToString(), false);
        }
    }
    private async Task ReadLoopAsync(DataContext thread) {
        while (await queue.Reader.WaitToReadAsync()) {
            // Cancellation is checked only after the wait returns, so an idle loop keeps waiting
            // until an item arrives, and that item is then left unread.
            if (token.IsCancellationRequested) {
                break;
            }
            // TryRead fails when another worker took the item first; the loop then simply waits
            // again.
            if (queue.Reader.TryRead(out WorkItem2? transfer)) {
                // Methoode oproepen.
                await SendItemAsync(thread, transfer);
            }
        }
    }
    /// <summary>
    /// Reports to the gateway before and after the worker handles the item, both keyed by the
    /// item's attempt number; the outcome also carries the item type and the worker's result.
    /// </summary>
    private async Task SendItemAsync(DataContext threadItem, WorkItem2 transfer) {
        await gateway.ProcessRequest(new CompletionEvent(threadItem.GetId(), transfer.GetAttempt()));
        var result = await threadItem.ExecuteAsync(transfer);
        await gateway.ProcessCommand(new WorkItemOutcome(transfer.GetAttempt(), transfer.Type, result));
    }
    /// <summary>
    /// Numbers items in enumeration order from the shared counter and ignores the connectivity
    /// value; with the counter at 4, two items get 5 and 6.
    /// </summary>
    private Task AssignAttempts(IEnumerable<(WorkItem2 Transfer, WorkerConnectivity Connectivity)> transferAndWorkerTuple) {
        transferAndWorkerTuple.ForEach(x => {
            var item = x.Transfer;
            item.SetAttempt(++attempt);
        });
        return Task.CompletedTask;
    }
    private Task EnqueueAsync((WorkItem2 Transfer, WorkerConnectivity Connectivity)[] transferAndWorkerTuple) => transferAndWorkerTuple.ForEachAsync(EnqueueItem);
    /// <summary>
    /// Each worker gets a clone numbered one past the previous one, for example attempt 10 with
    /// three workers gives 11, 12, 13. Each clone is made from the one before it, the sends are not
    /// awaited, and the shared counter is not changed.
    /// </summary>
    private Task DistributeChunks(WorkItem2 chunkTransfer) {
        int chunkNum = chunkTransfer.GetAttempt();
        foreach (var threadItem in workers) {
            var itemChunk = chunkTransfer.Clone();
            itemChunk.SetAttempt(++chunkNum);
            chunkTransfer = itemChunk;
            SendItemAsync(threadItem, chunkTransfer).RunAndForget();
        }
        return Task.CompletedTask;
    }
    public ReplicationHandler GetSettings() => settings;

    public void SetSettings(ReplicationHandler value) => settings = value;

    public ReplicationRunner GetJob() => job;

    /// <summary>
    /// Workers pick up items only once the runner's callbacks enqueue them.
    /// </summary>
    public Task<Util.ResultTuple> RunJobAsync() => GetJob().RunAsync();

    /// <summary>
    /// Only the item is written; the connectivity value is dropped.
    /// </summary>
    private ValueTask EnqueueItem((WorkItem2 Transfer, WorkerConnectivity Connectivity) transferAndWorkerTuple) =>
        queue.Writer.WriteAsync(transferAndWorkerTuple.Transfer);
}
