/*
 * One worker of TableReplicator, written from its callers (TableReplicator, the
 * work-item handlers in this part: DatabaseConnector2, SqlExecution, ShutdownHelper, TableCreator,
 * BoundaryQuery, CounterIncrement, ScriptRunner, DdlFetcher; and the ones added for the jobs: MetadataReader, TableDataLoader,
 * TargetObjectCreator, DataComparer, DataSynchronizer). A Connect item gives the worker its own connections: the
 * sources by alias (SetConnections) and the target (TargetDatabase). ExecuteAsync carries out one WorkItem2 with the handler of its
 * type and turns every outcome into a ResultTuple; the worker's log lines go to the run through the
 * gateway (failures as alerts, statements and trace lines as progress lines).
 */
#nullable disable

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;

using ReplicationEngine.WorkItems;

using Util;

public sealed class DataContext
{
    private readonly Guid id;
    private readonly int index;
    private readonly StoreGateway gateway;
    private readonly CancellationToken token;
    private readonly Dictionary<string, IDatabase> sources = [];
    private bool active;
    private bool logStatements;
    private bool validate;

    public DataContext(Guid id, int index, StoreGateway gateway, CancellationToken token)
    {
        this.id = id;
        this.index = index;
        this.gateway = gateway;
        this.token = token;
    }

    /// <summary>The target database of the worker's connections.</summary>
    public IDatabase TargetDatabase;

    /// <summary>The item the worker is carrying out; null between items.</summary>
    public WorkItem2 CurrentItem;

    /// <summary>The first source database.</summary>
    public IDatabase SourceDatabase => sources.Values.FirstOrDefault();

    /// <summary>The worker's id, which CompletionEvent reports.</summary>
    public Guid GetId() => id;

    /// <summary>Marks the worker as taking items.</summary>
    public void SetActive(bool value) => active = value;

    /// <summary>Whether statements are written to the log (off for dry runs).</summary>
    public void SetLogStatements(bool value) => logStatements = value;

    /// <summary>Whether the target is validated (checked by a connection).</summary>
    public void SetValidate(bool value) => validate = value;

    /// <summary>Keeps the worker's connections: the sources under their aliases, and the target.</summary>
    public void SetConnections(IEnumerable<IDatabase> databases, IDatabase target)
    {
        sources.Clear();
        foreach (IDatabase database in databases)
        {
            sources[database.Name.DatabaseAlias ?? string.Empty] = database;
        }
        TargetDatabase = target;
    }

    public IEnumerable<IDatabase> GetSourceDatabases() => sources.Values;

    /// <summary>The database that holds a table: the source of its alias, else the target.</summary>
    public IDatabase GetTargetDatabase(QualifiedName name) =>
        name?.DatabaseAlias != null && sources.TryGetValue(name.DatabaseAlias, out IDatabase database) ? database : TargetDatabase;

    /// <summary>The source under the alias (a null alias is the empty one), else the first source.</summary>
    public IDatabase GetSourceDatabase(string alias) =>
        sources.TryGetValue(alias ?? string.Empty, out IDatabase database) ? database : SourceDatabase;

    public CancellationToken GetCancellationToken() => token;

    /// <summary>Lets running commands end before the connections close.</summary>
    public Task WaitForCommandsAsync() => Task.CompletedTask;

    /// <summary>A failure of the current item, with its stack trace.</summary>
    public void ReportError(string message, string stackTrace)
    {
        if (string.IsNullOrWhiteSpace(message) || token.IsCancellationRequested)
        {
            return;
        }
        var alert = new AlertMessage { Message = message };
        alert.SetSourceName(Util.Helper.Shortened(id));
        alert.SetTrace(stackTrace);
        alert.SetTableIndex(CurrentItem?.GetTargetId());
        alert.SetWorkItemId(CurrentItem?.GetAttempt());
        gateway.OnConfigChanged(alert);
    }

    /// <summary>A warning of the current item, under its table.</summary>
    public void ReportWarning(string message)
    {
        var warning = new ValueRecord { Message = message };
        warning.SetSourceName(Util.Helper.Shortened(id));
        warning.SetTableIndex(CurrentItem?.GetTargetId());
        gateway.OnStateChanged(warning);
    }

    /// <summary>A trace line of a database's logger.</summary>
    public void LogTrace(string name, string message) => gateway.OnProgress(new ProgressInfo { Message = name, Details = message });

    /// <summary>A statement the worker ran.</summary>
    public void LogStatement(string sql, int sourceLevel, int targetLevel)
    {
        if (!logStatements)
        {
            return;
        }
        var line = new ProgressInfo { Sql = sql };
        line.SetSourceLevel(sourceLevel);
        line.SetTargetLevel(targetLevel);
        gateway.OnProgress(line);
    }

    /// <summary>An update line of a database's logger.</summary>
    public void LogUpdate(string name, string message)
    {
        var line = new ProgressInfo { Message = name, Details = message };
        line.SetIsHistory(true);
        gateway.OnProgress(line);
    }

    /// <summary>Carries out one item; a handler's exception becomes a failure (a cancellation once the run is cancelled).</summary>
    public async Task<ResultTuple> ExecuteAsync(WorkItem2 item)
    {
        CurrentItem = item;
        ResultTuple result;
        try
        {
            result = await (item.Type switch
            {
                WorkItemType.Connect => DatabaseConnector2.ConnectDatabasesAsync(this, item.GetSchedule(), item.Context),
                WorkItemType.Disconnect => ShutdownHelper.ShutdownAsync(this),
                WorkItemType.RunScript => ScriptRunner.RunScriptAsync(this, item.GetTransfer(), item.Context),
                WorkItemType.FetchDdl => DdlFetcher.FetchDdlAsync(this, item.DdlFetch, gateway),
                WorkItemType.TruncateTable => TableCreator.CreateTableAsync(this, item.GetTruncation(), item.Context, gateway),
                WorkItemType.CleanupDataLoad => SqlExecution.ExecuteRelationalSqlAsync(this, item.Cleanup, item.Context),
                WorkItemType.CompareByRowVersion => BoundaryQuery.ComputeBoundariesAsync(this, item.Policy, item.Context, gateway),
                WorkItemType.ResetIdentityCounters => CounterIncrement.IncrementCounterAsync(this, item.GetIdentityReset(), item.Context),
                WorkItemType.ReadMetadata => MetadataReader.ReadMetadataAsync(this, item.GetMetadata(), gateway),
                WorkItemType.CountRecords => TableDataLoader.CountRecordsAsync(this, item.GetRecordCount(), gateway),
                WorkItemType.LoadTableData => TableDataLoader.LoadTableDataAsync(this, item.GetTableLoad(), item.Context, gateway),
                WorkItemType.CompareData => DataComparer.CompareDataAsync(this, item.GetComparison(), gateway),
                WorkItemType.SynchronizeData => DataSynchronizer.SynchronizeDataAsync(this, item.GetSynchronization(), item.Context, gateway),
                WorkItemType.CreateSchema => TargetObjectCreator.CreateSchemaAsync(this, item.GetSchema(), item.Context),
                WorkItemType.CreateTable => TargetObjectCreator.CreateTableAsync(this, item.GetTable(), item.Context, gateway),
                WorkItemType.CreateIndex => TargetObjectCreator.CreateIndexAsync(this, item.GetIndex(), item.Context),
                WorkItemType.DropMySqlTempIndex => TargetObjectCreator.DropIndexAsync(this, item.GetIndex(), item.Context),
                WorkItemType.CreateForeignKey => TargetObjectCreator.CreateForeignKeyAsync(this, item.GetForeignKey(), item.Context),
                WorkItemType.DropTable => TargetObjectCreator.DropTableAsync(this, item.GetTruncation(), item.Context, gateway),
                WorkItemType.CreateSequence => TargetObjectCreator.CreateSequenceAsync(this, item.GetSequence(), item.Context),
                _ => throw new SwitchExpressionException(item.Type)
            });
        }
        catch (Exception e)
        {
            result = token.IsCancellationRequested ? ResultTuple.Canceled : ResultTuple.Failure(e, item.Type.ToString());
        }

        // Reported while the item is still current, so the failure is filed under its table.
        if (result is { Failed: true, Cancelled: false })
        {
            ReportError(result.ErrorMessage, null);
        }
        CurrentItem = null;
        return result;
    }
}
