/*
 * Prepares a replication run's target schema and feeds work to the worker dispatcher. Engine
 * checks pick a schema step and set per-table writer limits, and foreign-key links split tables
 * into dependency levels. Work items are counted in `pendingWorkCount` before they reach the
 * dispatcher or `connectivityQueue`, and `DecrementPendingAndSignal` completes
 * `pendingWorkCompletion` once the count returns to zero. `RunDeduplicatedPlanAsync` renames
 * recreated tables, then indexes, then foreign keys against names already in the target.
 * `ProcessTablesAsync` then runs table creation, indexing, constraints and assignment as parallel
 * phases, one after another, over a shared session.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Siard;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    /// <summary>
    /// Runs the schema step that the target engine and its version need.
    /// </summary>
    public Task<ResultTuple> ExecuteEngineSpecificWork()
    {
        // A Postgres-family engine is routed by version: major version 10 or later takes the Db2
        // step, and anything below 10 takes the Oracle step.
        bool isDb2LuwSource = GetEngine().Type.IsPostgresEngine()
            && !(GetDatabase().MajorVersion < 10);
        bool isOracleLuwSource = GetEngine().Type.IsPostgresEngine()
            && GetDatabase().MajorVersion < 10;

        if (GetEngine().Type.IsDb2Engine() || isDb2LuwSource)
        {
            return ProcessDb2SchemaAsync();
        }

        if (GetEngine().Type.IsOracleEngine() || isOracleLuwSource)
        {
            return ProcessOracleSchemaAsync();
        }

        // Every other engine needs no extra step and gets an already completed success.
        return ResultTuple.SuccessTask;
    }

    private bool IsEngineVersionSupported()
    {
        EngineType engineType = GetDatabase().Engine.Type;
        // Returns true when the engine is Oracle below major version 12, or a Postgres-family
        // engine other than PostgreSql itself; in every other case the result is whether the
        // engine is Db2.
        if (!engineType.IsOracleEngine() || GetDatabase().ParentServer.MajorVersion >= 12)
        {
            if (!engineType.IsPostgresEngine() || engineType == EngineType.Postgres)
            {
                return engineType.IsDb2Engine();
            }
        }

        return true;
    }

    private static string GetSingleColumnName(ReplicationTable table)
    {
        string[] columnNames = table.GetSelectedColumns()
            .Where(DelegateCache.Instance.IsFlagColumnItem)
            .Select(DelegateCache.Instance.GetColumnInfoText)
            .ToArray();
        // Zero matching columns or more than one both give null, so callers get a name only when
        // it is unambiguous.
        if (columnNames.Length != 1)
        {
            return null;
        }

        return columnNames[0];
    }

    /// <summary>
    /// Splits the tables into groups so that tables joined by a foreign key land in different groups.
    /// </summary>
    internal static List<List<(ReplicationTable Table, QualifiedName Name)>> GroupByDependencyLevel(
        (ReplicationTable Table, QualifiedName Name)[] tables, List<TableFkInfo> foreignKeys)
    {
        var childrenByParent = new Dictionary<QualifiedName, List<QualifiedName>>();
        foreach (TableFkInfo foreignKey in foreignKeys)
        {
            // Relations are stored in both directions, so a table conflicts with both its parents
            // and its children.
            AddRelation(foreignKey.TableName, foreignKey.ForeignTableName);
            AddRelation(foreignKey.ForeignTableName, foreignKey.TableName);
        }

        var levels = new Dictionary<QualifiedName, int>();
        var groups = new List<List<(ReplicationTable Table, QualifiedName Name)>>();
        // Tables are placed in input order, so the same set in another order can get different
        // groups.
        foreach (var item in tables)
        {
            List<QualifiedName> related = childrenByParent.GetValueOrDefault(item.Name);
            int level = 0;
            // A table already given a level as a neighbour of an earlier table moves one level
            // past it.
            if (levels.TryGetValue(item.Name, out int existingLevel))
            {
                level = existingLevel + 1;
            }

            if (related != null)
            {
                foreach (QualifiedName relatedName in related)
                {
                    // Raises the level past any neighbour at the same or a higher level. For
                    // tables [A, B] linked by one key, A gets level 0 and marks B as 0, then B
                    // gets 1, giving groups [[A], [B]].
                    if (levels.TryGetValue(relatedName, out existingLevel) && existingLevel >= level)
                    {
                        level = existingLevel + 1;
                    }
                }
            }

            levels[item.Name] = level;
            if (related != null)
            {
                foreach (QualifiedName relatedName in related)
                {
                    // Marks every neighbour with this level, so a neighbour processed later is
                    // pushed at least one level further.
                    levels[relatedName] = level;
                }
            }

            // Adds empty groups up to the chosen level, so the index is valid even when a level
            // jumps by more than one.
            while (groups.Count <= level)
            {
                groups.Add(new List<(ReplicationTable Table, QualifiedName Name)>());
            }

            groups[level].Add(item);
        }

        return groups;

        void AddRelation(QualifiedName parent, QualifiedName child)
        {
            if (!childrenByParent.TryGetValue(parent, out List<QualifiedName> children))
            {
                children = new List<QualifiedName>();
                childrenByParent[parent] = children;
            }

            children.Add(child);
        }
    }

    private DirectTableWriterInfo BuildWriterInfo(ReplicationTable table)
    {
        var writerInfo = new DirectTableWriterInfo();
        switch (GetEngine().Type)
        {
            case EngineType.CSV:
            case EngineType.Json:
            case EngineType.Xml:
            case EngineType.Yaml:
            case EngineType.Parquet:
            case EngineType.Avro:
            case EngineType.JsonLines:
            case EngineType.Orc:
                // File formats get a row limit only when output is compressed, the table has fewer
                // than two slices and a positive maximum is set; otherwise FileRowLimit keeps its
                // default.
                if (databaseOptions.IsCompressed
                    && table.GetProgressCounters().GetResult().Slices < 2
                    && replicationOptions.GetMaxRows() > 0)
                {
                    writerInfo.FileRowLimit = replicationOptions.GetMaxRows();
                }
                break;

            case EngineType.Excel:
                writerInfo.FileRowLimit = Meta.Engines.ExcelEngine.MaxRowCount(GetDatabase().Info.ExcelVersion);
                if (GetDatabase().Info.FirstRowColumns)
                {
                    // One row is kept free for the header row, so the sheet's data rows plus the
                    // header fit the version's row maximum.
                    writerInfo.FileRowLimit -= 1;
                }
                break;

            case EngineType.Siard:
                // Expects the target table to exist and to be a SiardTable; the cast and the
                // member access that follow depend on this.
                var siardTable = (SiardTable)GetDatabase().FindTable(table.GetTargetName());
                writerInfo.TableFolder = siardTable.Folder;
                writerInfo.SchemaFolder = siardTable.Schema.Folder;
                writerInfo.ColumnsInfo = ((Table)siardTable).Columns
                    .Cast<SiardColumn>()
                    .Select(DelegateCache.Instance.ToSiardColumnInfo)
                    .ToArray();
                break;
        }

        return writerInfo;
    }

    private int[] GetCompareColumnIndexes(ReplicationTable table)
    {
        // When the options are disabled, no column is compared and an empty array is returned.
        if (!databaseOptions.IsEnabled)
        {
            return Array.Empty<int>();
        }

        var columnIndexes = new List<int>();
        IDatabase database = GetDatabaseForTable(table);
        // Tables that are not created by the run are looked up by source name in their own
        // database; otherwise the target is searched by target name.
        Table existingTable = table.GetTableCreation() == default
            ? database.FindTable(table.GetSourceName())
            : GetDatabase().FindTableExisting(table.GetTargetName(), (string)null);
        if (existingTable is not null)
        {
            for (int index = 0; index < table.GetSelectedColumns().Length; index++)
            {
                ColumnDefinition column = table.GetSelectedColumns()[index];
                if (IsReferencingTextColumn(existingTable, column))
                {
                    // Stores the position within the selected columns, not within the table's full
                    // column list.
                    columnIndexes.Add(index);
                }
            }
        }

        return columnIndexes.ToArray();
    }

    public void DecrementPendingAndSignal()
    {
        // Never decrements below zero, so extra signals cannot push the count negative.
        var current = Volatile.Read(ref pendingWorkCount);
        while (current > 0 && Interlocked.CompareExchange(ref pendingWorkCount, current - 1, current) != current)
        {
            current = Volatile.Read(ref pendingWorkCount);
        }

        if (pendingWorkCount == 0)
        {
            // TrySetResult makes repeated signals after completion do nothing.
            pendingWorkCompletion.TrySetResult();
        }
    }

    private void EnqueueWork(WorkItemState workItem, WorkerConnectivity connectivity, bool runImmediately)
    {
        // Ingestion work is dropped when the ingestion limit is below one; it is logged and never
        // counted as pending.
        if (connectivity == WorkerConnectivity.Ingestion && metaContext.GetOptions().GetIngestionLimit() < 1)
        {
            LogInfo(null, ResourceStrings.GetString(-1948798565));
            return;
        }

        // Counts the item before handing it on, so completion cannot fire while it is still on its
        // way to a worker.
        Interlocked.Increment(ref pendingWorkCount);
        if (workItem.Connection == null)
        {
            workItem = workItem.Clone();
            workItem.Connection = GetPendingBatch();
        }

        if (runImmediately)
        {
            // Runs the handler at once and blocks the caller until it finishes.
            dispatcher.ConnectivityOpened.Invoke(new[] { (workItem, connectivity) }).Wait();
            return;
        }

        connectivityQueue.Enqueue((workItem, connectivity));
    }

    private void DispatchWork(WorkItemState workItem)
    {
        if (workItem.Connection == null)
        {
            workItem = workItem.Clone();
            workItem.Connection = GetPendingBatch();
        }

        // Adds the dispatcher's concurrency rather than one, so completion needs that many
        // decrements before the count reaches zero.
        Interlocked.Add(ref pendingWorkCount, dispatcher.GetConcurrency());
        dispatcher.GetItemHandler().Invoke(workItem);
    }

    private void EnqueueIngestionWork(WorkItemState workItem)
    {
        EnqueueWork(workItem, WorkerConnectivity.Ingestion, true);
    }

    private void EnqueueSourceAndTargetWork(WorkItemState workItem)
    {
        EnqueueWork(workItem, WorkerConnectivity.SourceAndTarget, false);
    }

    private void DispatchSourceAndTargetWork(WorkItemState workItem)
    {
        EnqueueWork(workItem, WorkerConnectivity.SourceAndTarget, true);
    }

    public void ResetQueue()
    {
        // Drops queued items and releases anyone waiting on completion, whatever work is still
        // counted.
        connectivityQueue.Clear();
        pendingWorkCount = 0;
        pendingWorkCompletion.TrySetResult();
    }

    public Task<ResultTuple> RunFullAsync()
    {
        return RunValidationCommandAsync(replicationOptions.GetErrorScript(), false);
    }

    public Task<ResultTuple> RunFullCancelableAsync()
    {
        // The cancelable variant passes a different option value and sets RunAsync's flag to true.
        return RunValidationCommandAsync(replicationOptions.GetNotifyBody(), true);
    }

    /// <summary>
    /// Gives the tables, indexes and foreign keys to be created names that are unique in the target.
    /// </summary>
    public Task<ResultTuple> RunDeduplicatedPlanAsync()
    {
        var deduplicator = new Meta.Deduplicator.QualifiedNameDeduplicator(
            GetEngine().MaxTableNameLength, GetDatabase().NameComparisonMode, replicationOptions.GetCasingMode());
        ReplicationTable[] allTables = metaContext.GetSelectedTables().ToArray();
        ReplicationTable[] tablesToRename = allTables.Where(DelegateCache.Instance.IsRecreateMode).ToArray();

        // Existing names are collected before any renaming, so new names are checked against
        // everything already in the target.
        CollectExistingNames();
        RenameTables();
        RenameIndexes();
        RenameForeignKeys();
        // Returns success even when cancellation stopped a step part way.
        return ResultTuple.Success.ToTask();

        void CollectExistingNames()
        {
            var filter = new TableNameFilter();
            IEnumerable<QualifiedName> renamedNames = tablesToRename.Select(table => table.GetTargetName());
            IEnumerable<QualifiedName> existingNames = GetDatabase().TableNames;
            // Names of tables that will be recreated are left out, so those tables may keep their
            // current names.
            filter.TableNames = existingNames.Except(renamedNames).ToHashSet();
            deduplicator.AddExistingNames(filter.TableNames);

            // Only indexes and foreign keys that belong to kept tables are reserved, taken from
            // the same filtered name set.
            IEnumerable<QualifiedName> indexNames = GetDatabase().IndexInfos
                .Where(filter.IsIndexOnTable)
                .Select(index => new QualifiedName(index.TableName.Parent, index.IndexName));
            deduplicator.AddExistingNames(indexNames);

            IEnumerable<QualifiedName> foreignKeyNames = GetDatabase().FkInfos
                .Where(filter.IsForeignKeyBetweenTables)
                .Select(DelegateCache.Instance.GetConstraintName);
            deduplicator.AddExistingNames(foreignKeyNames);
        }

        void RenameTables()
        {
            ForeignKeyDefinition[] foreignKeys = GetTables().SelectMany(table => table.GetForeignKeys()).ToArray();
            foreach (ReplicationTable table in tablesToRename)
            {
                var redirect = new ForeignKeyTargetFilter2();
                if (GetCancellationToken().IsCancellationRequested)
                {
                    // Cancellation stops renaming here; tables already renamed keep their new
                    // names.
                    break;
                }

                redirect.oldForeignTable = table.GetTargetName();
                redirect.newForeignTable = deduplicator.GetDeduplicatedName(redirect.oldForeignTable);
                if (redirect.oldForeignTable != null && !redirect.oldForeignTable.Equals(redirect.newForeignTable))
                {
                    table.SetTargetName(redirect.newForeignTable);
                    // Foreign keys in every table that pointed at the old name are redirected to
                    // the new one, so references stay valid after the rename.
                    foreignKeys.Where(redirect.TargetsForeignTable).ForEach(redirect.RedirectForeignTable);
                }
            }
        }

        void RenameIndexes()
        {
            // Targets without index support keep their index names unchanged.
            if (!GetDatabase().SupportsIndexes)
            {
                return;
            }

            foreach (ReplicationTable table in allTables.Where(DelegateCache.Instance.NeedsIndexes))
            {
                if (GetCancellationToken().IsCancellationRequested)
                {
                    return;
                }

                foreach (IndexDefinition index in table.GetIndexes())
                {
                    // Index names are qualified with the renamed table's parent, so two indexes
                    // with the same name in one parent get different names.
                    var indexName = new QualifiedName(table.GetTargetName()?.Parent, index.TargetName);
                    // Only the name part of the result is stored; the parent comes from the table.
                    index.TargetName = deduplicator.GetDeduplicatedName(indexName).Name;
                }
            }
        }

        void RenameForeignKeys()
        {
            if (!GetDatabase().SupportsForeignKeys)
            {
                return;
            }

            foreach (ReplicationTable table in allTables.Where(DelegateCache.Instance.RequiresDeferredSetup))
            {
                if (GetCancellationToken().IsCancellationRequested)
                {
                    return;
                }

                foreach (ForeignKeyDefinition foreignKey in table.GetForeignKeys())
                {
                    // Foreign-key names are deduplicated as full qualified names, unlike index
                    // names.
                    foreignKey.TargetName = deduplicator.GetDeduplicatedName(foreignKey.TargetName);
                }
            }
        }
    }

    /// <summary>
    /// Creates the tables, indexes and foreign keys in the target schema, each step in parallel.
    /// </summary>
    public Task<ResultTuple> ProcessTablesAsync(IDatabase database, ReplicationTable[] tables,
        ReplicationTable[] tablesToProcess, bool isExtended)
    {
        var session = new ReplicationSession();
        session.tables = tables;
        session.database = database;
        session.parent = this;
        if (tablesToProcess == null)
        {
            // A null list means every table is processed.
            tablesToProcess = GetTables();
        }

        Util.Helper.DebugLog(
            $"{ResourceStrings.GetString(-1948794962)}{ResourceStrings.GetString(-1948798639)}{tablesToProcess.Length}{ResourceStrings.GetString(-1948798598)}",
            null, null);

        var executionOptions = new ExecutionOptions();
        executionOptions.SetIsEnabled(databaseOptions.IsEnabled);
        executionOptions.SetIsStrict(databaseOptions.IsReadOnly);
        executionOptions.SetAppName(databaseOptions.Application);
        executionOptions.SetIsExtended(isExtended);
        session.tableOptions = executionOptions;

        // Each Parallel.ForEach blocks until all its tables finish, so the phases never overlap:
        // tables exist before indexes, and indexes exist before constraints.
        Parallel.ForEach(tablesToProcess, session.EnsureTableExists);

        // Cancellation is checked only between phases; the first phase always runs in full.
        if (session.database.SupportsIndexes && !GetCancellationToken().IsCancellationRequested)
        {
            Parallel.ForEach(tablesToProcess, session.IndexTable);
        }

        if (session.database.SupportsForeignKeys && !GetCancellationToken().IsCancellationRequested)
        {
            Parallel.ForEach(tablesToProcess, session.ApplyConstraints);
        }

        // For targets with index support and two of the AppName values, a second table pass runs
        // after constraints.
        bool createsAfterConstraints = session.database.SupportsIndexes
            && databaseOptions.Application is AppName.Replicator or AppName.OmniLoader;
        if (createsAfterConstraints && !GetCancellationToken().IsCancellationRequested)
        {
            Parallel.ForEach(tablesToProcess, session.EnsureTableExists);
        }

        if (!GetCancellationToken().IsCancellationRequested)
        {
            Parallel.ForEach(tablesToProcess, session.AssignTables);
        }

        // All work has already finished by this point, so the returned task is already complete.
        return ResultTuple.SuccessTask;
    }

    private WorkItemState CreateForeignKeyWorkItem((ReplicationTable Table, ForeignKeyDefinition ForeignKey) item)
    {
        ForeignKeyDefinition2 definition = BuildForeignKeyInfo(item.Table, item.ForeignKey);
        // Tables whose key cannot be described get no work item, and nothing is enqueued or
        // counted for them.
        if (definition == null)
        {
            return null;
        }

        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.CreateForeignKey);
        workItem.Connection = GetPendingBatch();
        workItem.SetSourceSlice(item.Table.GetRunId());
        workItem.SetForeignKeyDefinition(definition);
        // Queued rather than run at once, though it is already counted as pending.
        EnqueueSourceAndTargetWork(workItem);
        return workItem;
    }

    private bool HasCascadingForeignKey(WorkItemState workItem)
    {
        // Only SQL Server targets are checked; every other engine reports no cascade.
        if (!GetEngine().Type.IsSqlServerEngine())
        {
            return false;
        }

        ForeignKeyDefinition2 definition = workItem.GetForeignKeyDefinition();
        // A cascade on either delete or update is enough.
        return definition.GetOnDeleteAction() == ForeignKeyAction.Cascade
            || definition.GetOnUpdateAction() == ForeignKeyAction.Cascade;
    }

    internal static void SetMaxLevel<TKey>(Dictionary<TKey, int> levels, TKey key, int level)
    {
        // Keeps the highest level seen: with 2 stored, a level of 1 leaves 2, while 3 replaces it.
        if (!levels.TryGetValue(key, out int existingLevel) || level > existingLevel)
        {
            levels[key] = level;
        }
    }

    private bool IsNotExported(ReplicationTable table)
    {
        var exportDatabase = GetDatabaseForTable(table) as IExportDatabase;
        // A database that is not an export database counts as not exported, just like one whose
        // ShouldExport is false.
        return !(exportDatabase != null && exportDatabase.ShouldExport);
    }

    internal static bool IsReferencingTextColumn(Table table, ColumnDefinition column)
    {
        TableColumn sourceColumn = column.SourceColumn2;
        TableColumn targetColumn = column.TargetColumn2;
        ColumnType? columnType = targetColumn?.DataType?.ColumnType;
        // The reference check runs only for text columns that are in no primary or unique key of
        // the source or the target.
        if (columnType.GetValueOrDefault().IsText() && !sourceColumn.InAnyPrimaryOrUniqueKey(table.Indexes))
        {
            if (targetColumn?.InAnyPrimaryOrUniqueKey(table.Indexes) != true)
            {
                return table.IsReferencingColumn(column.GetColumnName());
            }
        }

        // Columns that fail the text or key conditions are always reported as true.
        return true;
    }

    private bool IsUnreferenced(QualifiedName tableName)
    {
        // An empty foreign-key list makes every table count as unreferenced.
        return GetDatabase().FkInfos.All(foreignKey => foreignKey.ForeignTableName != tableName);
    }

    private IEnumerable<QualifiedName> GetDependentTables(QualifiedName tableName)
    {
        var filter = new ForeignTableNameFilter();
        filter.tableName = tableName;
        // The query is lazy, so it reads the current foreign keys each time it is enumerated.
        return GetDatabase().FkInfos
            .Where(filter.MatchesTableName)
            .Select(DelegateCache.Instance.GetForeignTableName2);
    }

    private ReplicationTable FindTableByName(QualifiedName tableName)
    {
        // Matches on target name and returns null when no table has it.
        return GetTables().FirstOrDefault(table => table.GetTargetName() == tableName);
    }

    internal static WorkItemState CreateApproximateSizesItem(string name, QualifiedName[] tableNames)
    {
        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.ApproximateTableSizes);
        // The table names are stored as the estimator's Columns.
        var sizeEstimator = new TableReference { Name = name, Columns = tableNames };
        workItem.SetTableSizeEstimator(sizeEstimator);
        return workItem;
    }

    internal static RecordStatistics CreateTableInfo(ReplicationTable table)
    {
        RecordStatistics statistics = table.GetComparisonStats();
        return new RecordStatistics
        {
            IdRunTable = table.GetRunId(),
            IdJobGroup = Random.Shared.Next(),
            SourceTableName = table.GetSourceName(),
            BytesPerRecord = table.GetTableSettings().BytesPerRecord,
            RecordsTotal = statistics.GetTotalChanges(),
            RecordsGroup = statistics.GetTotalChanges(),
            Slices = statistics.Slices
        };
    }
}
