/*
 * The planner's helper classes that its stages name and no file holds, written
 * from their callers: the schema step's context (CreateOrFetchSchemas), the drop of tables that are
 * recreated, in waves that follow the target's foreign keys (DropDeferredCreateTables), the data
 * copy of a set of tables (CopyTableData) and the queuing of one table's load per slice
 * (DataMigrator.LoadTables).
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Siard;
using ReplicationEngine.WorkItems;
using Util.Extensions;

#nullable disable

public sealed partial class ReplicationPlanner
{
    /// <summary>
    /// Drop waves: first the tables no other table of the set references, then the ones they
    /// referenced, and so on; tables in a cycle go together in the last wave.
    /// </summary>
    private IEnumerable<(TableReplicationConfig Table, QualifiedName Name)[]> BuildDependencyWaves(QualifiedName[] names, List<TableFkInfo> fkInfos)
    {
        var keys = fkInfos ?? [];
        var pending = names.ToList();
        while (pending.Count > 0)
        {
            var ready = pending.Where(name => !keys.Any(fk => Equals(fk.ForeignTableName, name) && !Equals(fk.TableName, name)
                                                              && pending.Any(other => Equals(other, fk.TableName)))).ToList();
            if (ready.Count == 0)
            {
                ready = pending;
            }

            yield return ready.Select(name => (FindSelectedTable(name), name)).ToArray();
            pending = pending.Except(ready).ToList();
        }
    }

    /// <summary>Sequences are made only when a recreated table has an incrementing column.</summary>
    private bool NeedsRowLimit() => GetTables().Any(DelegateCache.Instance.HasCreatedIncrementingColumn);

    /// <summary>Only tables whose database exports their data go through the intermediate database.</summary>
    private bool IsExcludedFromExport(TableReplicationConfig table) => GetTableDatabase(table) is IExportDatabase { ShouldExport: true };

    /// <summary>The first pass into the intermediate database is finished once its queued work is done.</summary>
    private System.Threading.Tasks.Task RunPostProcessAsync() => WaitForIdleAsync();

    private sealed class SchemaContext
    {
        public ReplicationPlanner owner;
        public IDatabase database;
        /// <summary>The first database's default schema.</summary>
        public string tableName;

        internal bool IsOtherName(string schema) => schema.HasContent() && schema != tableName;

        internal string ApplyTableCasing(string schema) =>
            owner.GetPrimaryDatabase().ApplyCasing(schema, false, owner.Options.GetNameCasing());

        /// <summary>A table with no schema goes to the target's default schema.</summary>
        internal string ResolveSchema(string schema) => schema.HasContent() ? schema : database.DefaultSchema;

        internal bool SchemaMissing(string schema) => schema.HasContent() && !database.SchemaExists(schema);
    }

    private sealed class ForeignKeyPlanner
    {
        public ReplicationPlanner owner;
        public List<TableFkInfo> foreignKeys;
        /// <summary>Drop the target name even when the target's metadata does not hold the table.</summary>
        public bool includeUnmatched;

        internal QualifiedName ResolveTargetName(TableReplicationConfig table) =>
            owner.GetPrimaryDatabase().FindTable(table.TargetName)?.Name ?? (includeUnmatched ? table.TargetName : null);

        /// <summary>Drops the table; the drop item carries the source and the target name.</summary>
        internal void QueueDropForeignKeyTable(TableReplicationConfig table, QualifiedName name)
        {
            var mapping = new NameMapping();
            mapping.SetSourceName(table?.Name ?? name);
            mapping.SetTargetName(name);
            var item = new WorkItem2 { Type = WorkItemType.DropTable, Context = owner.GetStorage() };
            item.SetTargetId(table?.GetRetryCount());
            item.SetTruncation(mapping);
            owner.EnqueueSourceTarget(item);
        }

        /// <summary>Drops the level tables that QueueCreateTable makes of a partitioned table (levels 1 and up).</summary>
        internal void QueueDropPartitionTables(TableReplicationConfig table, QualifiedName name)
        {
            for (int level = 1; table != null && level < table.GetPartitionCount(); level++)
            {
                QualifiedName levelName = name.NameAppend($"{StringResources.GetString(-1029292241)}{level}");
                if (owner.GetPrimaryDatabase().FindTable(levelName) != null)
                {
                    QueueDropForeignKeyTable(table, levelName);
                }
            }
        }
    }

    private sealed partial class DataMigrator
    {
        /// <summary>Loads the tables that copy data; a single-worker copy loads them one at a time.</summary>
        internal System.Threading.Tasks.Task CopyTablesAsync(TableReplicationConfig[] tables, bool isSingleWorker) =>
            LoadEachTableAsync(tables.Where(ShouldCopyData), isSingleWorker);
    }

    private sealed class SliceLoadPlanner
    {
        public DataMigrator context;
        public TableReplicationConfig table;
        public IReadOnlyCollection<TableColumn> sourceColumns;
        public IReadOnlyCollection<TableColumn> targetColumns;
        public string[] loadOptions;
        public LoadMode loadMode;
        public IDatabase database;
        public Table partitionTable;
        public bool isPartitioned;
        public bool isSliced;

        /// <summary>The progress of one partition's load (0: the whole table), counted under the table's run id.</summary>
        internal TransferStatus BuildSliceStatus(int partition) => new()
        {
            IdRunTable = table.GetRetryCount(),
            IdJobGroup = table.GetSliceCount() > 1 ? table.GetRetryCount() : null,
            Partition = partition,
            Partitions = table.GetPartitionCount(),
            RecordsTotal = table.GetTableOptions().RecordsRun ?? table.GetTableOptions().Records ?? 0
        };

        /// <summary>
        /// The source conditions of one partition's slices: the partition's own expression (or the
        /// table's filter) combined with the extra condition; one slice with no condition at all.
        /// </summary>
        internal string[] RunSliceQuery(int partition, TransferStatus status, string condition)
        {
            string[] expressions = table.GetPartitioningWhereExpressions();
            string where = partition >= 1 && partition <= expressions.Length ? expressions[partition - 1] : table.MergedSourceWhere;
            return [Database.CombineWhere(where, condition)];
        }

        /// <summary>One slice for each partitioning expression, combined with the table's filter.</summary>
        internal IEnumerable<string> ListSliceFiles(string expression) => [Database.CombineWhere(expression, table.MergedSourceWhere)];

        internal void QueueSliceLoads(TransferStatus status, string sourceCondition, int index)
        {
            status.Slice = index;
            var load = new LoadTableDataItem
            {
                TableName = table.TargetName,
                SourceName = table.Name,
                SourceTableCondition = sourceCondition,
                SourceColumns = sourceColumns.ToArray(),
                TargetColumns = targetColumns.ToArray(),
                Expressions = loadOptions,
                LoadMode = loadMode,
                Status = status,
                IsTrial = context.Engine.Plan.IsTrial,
                // A SIARD target's writer takes the folders and column positions of the table that
                // ConversionStart built on the planner's target, as 004's MetadataLoader.BuildWriterInfo.
                WriterInfo = context.Engine.GetPrimaryDatabase().FindTable(table.TargetName) is SiardTable siard
                    ? new DirectTableWriterInfo { SchemaFolder = siard.Schema.Folder, TableFolder = siard.Folder, ColumnsInfo = siard.Columns.Cast<SiardColumn>()
                        .Select(c => new DirectTableWriterInfo.ColumnInfo { Name = c.Name, Index = c.ColumnIndex, LobFolder = c.LobFolder }).ToArray() }
                    : null
            };
            var item = new WorkItem2 { Type = WorkItemType.LoadTableData, Context = context.Engine.GetStorage() };
            item.SetSourceId(status.IdJobGroup);
            item.SetTargetId(table.GetRetryCount());
            item.SetPartition(status.Partition);
            item.SetTableLoad(load);
            context.Engine.EnqueueSourceTarget(item);
        }
    }
}
