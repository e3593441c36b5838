/*
 * The work items of a worker (DataContext) that read table data from a source:
 * CountRecords (the rows of a table or of one partition, sent to the run as a MappingSpec) and
 * LoadTableData (one slice of a table copied into its target table). The load reads the slice
 * with the source's table reader, converts the values for the target (TransformingReader) and
 * writes them with the engine's Loader (004), which picks bulk copy, batched statements or a
 * direct writer by the load mode. Its progress goes into the slice's TransferStatus, which the
 * run keeps under the item's number (ReplicationRunner.UpdateWorkItemStats).
 */
#nullable disable

using System.Data;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;
using Meta.Loader;

using MetaAdapter.Base.Readers;

using Util;

public static class TableDataLoader
{
    public static async Task<ResultTuple> CountRecordsAsync(DataContext context, CountRequest request, IReportWriter reporter)
    {
        IDatabase source = context.GetSourceDatabase(request.GetTableName()?.DatabaseAlias);
        long count = await source.GetTableRecordCountAsync(request.GetTableName(), request.Filter);
        await reporter.ApplyMapping(new MappingSpec(request.GetTableName(), request.GetPartition(), count));
        return ResultTuple.Success;
    }

    public static async Task<ResultTuple> LoadTableDataAsync(DataContext context, LoadTableDataItem load, ExecutionOptions options, IReportWriter reporter)
    {
        TransferStatus status = load.Status ?? new TransferStatus();
        status.WorkItemId = context.CurrentItem.GetAttempt();
        status.SourceTableName = load.SourceName;
        status.LoadMode = load.LoadMode;
        var statistics = new TransferStatistics
        {
            WorkItemId = status.WorkItemId,
            IdJobGroup = status.IdJobGroup,
            IdRunTable = status.IdRunTable,
            Partition = status.Partition,
            Partitions = status.Partitions,
            Slice = status.Slice,
            RecordsTotal = status.RecordsTotal,
            SourceTableName = load.SourceName
        };
        Report(statistics);

        // A run that executes nothing reads nothing either.
        if (options.SkipValidation)
        {
            return ResultTuple.Success;
        }

        IDatabase source = context.GetSourceDatabase(load.SourceName?.DatabaseAlias);
        IDatabase target = context.TargetDatabase;
        var mapping = new LoaderColumnMappingSet(load.SourceColumns, load.TargetColumns);
        string[] names = mapping.GetSourceColumnNames();

        using IDataReader reader = await source.GetTableReaderAsync(load.SourceName, names, load.Expressions ?? names, load.SourceTableCondition,
            cancellation: context.GetCancellationToken());
        using var transformer = new TransformingReader(reader, mapping, source, target, (name, message) => context.ReportWarning($"{name}: {message}"))
        {
            IsTrial = load.IsTrial
        };

        await using var loader = new ReplicationEngine.Loader(target, load.TableName, mapping, MetadataLoader.ToLoaderMode(load.LoadMode), statistics, load.WriterInfo)
        {
            ProgressCallback = Report,
            ReportError = e => context.ReportError(e.Message, e.StackTrace),
            LogSql = sql => context.LogStatement(sql, 0, status.Slice),
            LogSqlError = message => context.LogTrace(load.TableName?.ToString(), message),
            Cancellation = context.GetCancellationToken()
        };
        return (ResultTuple)await loader.Execute(transformer);

        // The figures the loader keeps go to the slice's status, which the run and the screens read.
        void Report(TransferStatistics figures)
        {
            status.RecordsProcessed = figures.RecordsProcessed;
            status.BytesProcessed = figures.BytesProcessed;
            status.TimeTotalMs = figures.TimeTotalMs;
            status.RecordsTotal = figures.RecordsTotal;
            status.IsSlowMode = figures.IsSlowMode;
            status.Result = figures.Result;
            reporter.StartJob(status);
        }
    }
}
