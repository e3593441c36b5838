/*
 * Queues conversion work for the target database and drains it between phases. Each operation
 * builds a WorkItemState with a work item type, a connection from GetPendingBatch and one info
 * payload, then hands it to EnqueueSourceAndTargetWork. Queued items run only when
 * FinishPendingWorkAsync is awaited, so each drain marks the point where later steps may rely on
 * earlier ones. The nested context classes hold what the lambdas and per-table callbacks need: the
 * loader, foreign key lists, a run id counter and index sort-key lists.
 */
#nullable disable

using Meta;
using Meta.Interfaces;
using Meta.Model;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using System.Diagnostics;
using Util;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    /// <summary>
    /// Each target name maps to the first table from GetTables with that target name, and names
    /// with no match are dropped. With waitForCompletion set, the queue is drained after every
    /// table, so truncates run one at a time. Otherwise all of them run in the final drain, which
    /// also happens for empty input.
    /// </summary>
    private async Task TruncateDataLoadTablesAsync(IEnumerable<QualifiedName> tableNames, bool waitForCompletion)
    {
        // Each name is a linear scan over GetTables, and duplicate names give duplicate truncate
        // items.
        ReplicationTable[] truncateTables = tableNames
            .Select(a => GetTables().FirstOrDefault(b => b.GetTargetName() == a))
            .Where(t => t != null)
            .ToArray();

        foreach (var tableMap in truncateTables)
        {
            var names = new QualifiedNamePair2();
            names.SetSource(tableMap.GetSourceName());
            names.SetTarget(tableMap.GetTargetName());

            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.TruncateTable);
            workItem.Connection = GetPendingBatch();
            // The table's run id becomes the source slice of the item.
            workItem.SetSourceSlice(tableMap.GetRunId());
            workItem.SetTruncateTableInfo(names);

            EnqueueSourceAndTargetWork(workItem);

            if (waitForCompletion)
            {
                await FinishPendingWorkAsync();
            }
        }

        await FinishPendingWorkAsync();
    }

    /// <summary>
    /// Holds state for dropping target tables along with the foreign keys that point at them.
    /// foreignKeys must be set before DropTableCascade is called, or the LINQ query throws.
    /// </summary>
    private sealed class FkContext
    {
        public MetadataLoader Planner;

        public bool includeUnmatched;

        public List<TableFkInfo> foreignKeys;

        /// <summary>
        /// The second element is the exact existing name if the target database has the table.
        /// Otherwise it is the mapped target name when includeUnmatched is set, and null when it is
        /// not.
        /// </summary>
        internal (ReplicationTable, QualifiedName) ResolveTableName(ReplicationTable table)
        {
            QualifiedName existing = Planner.GetDatabase().FindTableExistingExact(table.GetTargetName())?.Name;
            if (existing == null)
            {
                existing = includeUnmatched ? table.GetTargetName() : null;
            }
            return (table, existing);
        }

        internal void DropTableCascade(ReplicationTable table, QualifiedName targetName)
        {
            // Collects every key whose referenced table is targetName as (referencing table,
            // constraint name) pairs. Example: if A and B reference T through FK_A and FK_B,
            // dropping T carries (A, FK_A) and (B, FK_B).
            QualifiedNamePair[] referencing = foreignKeys
                .Where(s => s.ForeignTableName.Equals(targetName))
                .Select(v =>
                {
                    var pair = new QualifiedNamePair();
                    pair.SetLeft(v.TableName);
                    pair.SetRight(v.ConstraintName);
                    return pair;
                })
                .ToArray();

            var mapping = new TableMapping2();
            mapping.SetSourceName(table.GetSourceName());
            mapping.SetTargetName(targetName);
            mapping.SetColumns(referencing);

            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.DropTable);
            workItem.Connection = Planner.GetPendingBatch();
            workItem.SetSourceSlice(table.GetRunId());
            workItem.SetDropTableInfo(mapping);

            // The item is only queued here, so the caller must drain the queue with
            // FinishPendingWorkAsync.
            Planner.EnqueueSourceAndTargetWork(workItem);
        }

        internal void DropPartitions(ReplicationTable table, QualifiedName targetName)
        {
            // Partitions are dropped only when the database supports them, the table is not null
            // and not excluded, and it has more than one partition.
            if (Planner.GetDatabase().SupportsPartitions && table != null && !table.IsPartitioningSourceOnly() && table.GetPartitionCount() > 1)
            {
                for (int partition = 1; partition <= table.GetPartitionCount(); partition++)
                {
                    // Each partition name is targetName plus a resource-string suffix and a
                    // 1-based number; with three partitions, suffix1 to suffix3 are checked. Names
                    // missing from TableNames are skipped without any message.
                    QualifiedName partitionName = targetName.NameAppend($"{ResourceStrings.GetString(-1948795140)}{partition}");
                    if (Planner.GetDatabase().TableNames.Contains(partitionName))
                    {
                        DropTableCascade(table, partitionName);
                    }
                }
            }
        }
    }

    private async Task<ResultTuple> CreateSchemasForWorkItemsAsync()
    {
        // Returns success without queuing anything when the engine has no schemas or the database
        // is not relational.
        if (!GetEngine().SupportsSchemas || !GetDatabase().IsRelational)
        {
            return ResultTuple.Success;
        }

        IDatabase database = metaContext.GetTargetDatabase();
        // Reading index 0 requires at least one source database.
        string defaultSchema = GetSourceDatabases()[0].DefaultSchema;

        // This takes the schemas of tables whose TempTable is null. A null schema is kept here and
        // replaced by the target default below.
        IEnumerable<string> createSchemasTask = GetTables()
            .Where(r => r.GetTableCreation() != ReplicationEngine.Options.TableCreation.ExpectExisting)
            .Select(b => b.GetTargetName()?.Parent)
            .Distinct();

        IEnumerable<string> schemaNames;
        // When user data types migrate, their schemas are added as well. The source default schema
        // is left out, and the rest are cased with the target's naming rules.
        if (replicationOptions.GetUserDataTypesEnabled())
        {
            schemaNames = GetSourceDatabases()
                .SelectMany(a => a.UserDataTypes)
                .Select(c => c.Name.Parent)
                .Where(s => !s.EqualsSimple(defaultSchema))
                .Select(s => database.ApplyCasing(s, false, replicationOptions.GetCasingMode()))
                .Distinct();
        }
        else
        {
            schemaNames = Array.Empty<string>();
        }

        // Null becomes the target default schema, then existing schemas are removed. The second
        // Distinct is needed because replacing null can repeat the default. Example: {null,
        // "sales"} with default "dbo" and "sales" present leaves only "dbo", if it is missing.
        string[] schemas = createSchemasTask.Union(schemaNames)
            .Distinct()
            .Select(a => a ?? database.DefaultSchema)
            .Where(s => s != null && !database.SchemaExists(s))
            .Distinct()
            .ToArray();

        // The count is reported before queuing, and it is zero when nothing is missing.
        messageDispatcher.SetSchemaCount(schemas.Length);

        foreach (string name in schemas)
        {
            var createSchemaWork = new TextHolder();
            createSchemaWork.SetText(GetDatabase().Expanded(name));

            var workItemExist = new WorkItemState();
            workItemExist.SetWorkItemType(WorkItemType.CreateSchema);
            workItemExist.Connection = GetPendingBatch();
            workItemExist.SetSchemaDefinition(createSchemaWork);

            EnqueueSourceAndTargetWork(workItemExist);
        }

        // The schemas must exist before the target's schema list is refreshed below.
        await FinishPendingWorkAsync();

        // New names are either added to the in-memory schema list directly or read back by a
        // ReadMetadata item for the Schemas section, and that item is drained before returning.
        if (replicationOptions.LoadsMetadataFromSchema())
        {
            database.AddSchemas(schemas);
        }
        else
        {
            var metadataWorkItem = new SectionReference();
            metadataWorkItem.SetIsFlagged(true);
            metadataWorkItem.SetSection(MetadataSection.Schemas);

            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.ReadMetadata);
            workItem.SetMetadataReadInfo(metadataWorkItem);

            EnqueueSourceAndTargetWork(workItem);
            await FinishPendingWorkAsync();
        }

        return ResultTuple.Success;
    }

    private sealed class AliasContext
    {
        public string alias;

        internal bool MatchesAlias(ReplicationTable table)
        {
            return table.GetSourceName().DatabaseAlias == alias;
        }
    }

    /// <summary>
    /// Per-index state. The two lists get entries in parallel: one keyed by column name, the other
    /// by data type, both with the index's sort direction.
    /// </summary>
    private sealed class IndexBuildContext
    {
        public ReplicationTable Table;

        public TableColumn Column;

        public Meta.Model.Index Index;

        public List<IndexDefinition.IndexColumnSpec> NameSortKeys;

        public List<IndexDefinition.IndexColumnSpec> ColumnSortKeys;

        public ReplicationSession Owner;

        /// <summary>
        /// Returns the table's column mapping that AliasPredicate matches by name, or null if none
        /// matches.
        /// </summary>
        internal ColumnDefinition FindIndexColumn(string name)
        {
            var matcher = new AliasPredicate();
            matcher.ColumnName = name;
            return Table.GetColumnMappings().FirstOrDefault(matcher.MatchesColumn);
        }

        internal bool IsIndexable(ColumnDefinition column)
        {
            // Parses the column's type name through Column and asks the engine whether that type
            // can be indexed, so Column and Owner must be set.
            return Owner.parent.GetEngine().Indexable(Column.ParseTypeName(column.GetTypeName()));
        }

        internal void AddSortKeys(ColumnDefinition column)
        {
            // Columns that are not in Index add nothing, so both lists always keep the same length
            // and order.
            IndexColumn indexColumn = Index.Columns.FirstOrDefault(c => c.Name == column.GetColumnName());
            if (indexColumn != null)
            {
                NameSortKeys.Add(new IndexDefinition.IndexColumnSpec(column.GetColumnName(), indexColumn.SortDirection));
                ColumnSortKeys.Add(new IndexDefinition.IndexColumnSpec(column.GetDataType(), indexColumn.SortDirection));
            }
        }

        internal bool IsNotIndexable(ColumnDefinition column)
        {
            // The exact negation of IsIndexable, for use where a predicate delegate is needed.
            return !Owner.parent.GetEngine().Indexable(Column.ParseTypeName(column.GetTypeName()));
        }
    }

    private async Task<ResultTuple> LoadMetadataAsync()
    {
        var runContext = new MetadataRunContext();
        runContext.Owner = this;
        runContext.WorkItemCounter = 0;
        var targetRequest = new SectionReference();
        targetRequest.SetIsFlagged(true);
        runContext.TargetRequest = targetRequest;
        runContext.SkipTableLoad = replicationOptions.SkipsTableLoad();
        runContext.Databases = metaContext.GetDatabases();

        // Parsed state is cleared on every database before any metadata is queued.
        ReadOnlySpanExtensions.ForEach<IDatabase>(runContext.Databases, db => (db as IParsingDatabase)?.ClearAll());

        // If table loading is skipped, all metadata and tables are read only when not preloaded,
        // and table metadata is queued with true either way. Otherwise source metadata, tables,
        // then table metadata with false run in that order.
        if (runContext.SkipTableLoad)
        {
            if (!databaseOptions.IsMetadataPreloaded)
            {
                await runContext.QueueAllMetadata();
                await runContext.LoadTablesAsync();
            }

            await runContext.QueueTableMetadata(true);
        }
        else
        {
            await runContext.QueueSourceMetadata();
            await runContext.LoadTablesAsync();
            await runContext.QueueTableMetadata(false);
        }

        return ResultTuple.Success;
    }

    private async Task ApplyForeignKeysAsync(List<(ReplicationTable, ForeignKeyDefinition)> foreignKeys)
    {
        // On single-worker engines and on the engine type tested here, keys are created strictly
        // one at a time. The queue is drained after every key that yields a work item.
        if (GetEngine().IsSingleWorkerMetaEngine() || GetEngine().Type.IsMySqlEngine())
        {
            foreach ((ReplicationTable, ForeignKeyDefinition) foreignKey in foreignKeys)
            {
                if (CreateForeignKeyWorkItem(foreignKey) != null)
                {
                    await FinishPendingWorkAsync();
                }
            }

            return;
        }

        // Other engines queue each group from GroupForeignKeysByLevel together and drain it before
        // the next group starts. An item that HasCascadingForeignKey reports is drained at once
        // instead of waiting for its group.
        foreach (HashSet<(ReplicationTable, ForeignKeyDefinition)> level in GroupForeignKeysByLevel(foreignKeys))
        {
            foreach ((ReplicationTable, ForeignKeyDefinition) foreignKey in level)
            {
                WorkItemState workItem = CreateForeignKeyWorkItem(foreignKey);
                if (workItem != null && HasCascadingForeignKey(workItem))
                {
                    await FinishPendingWorkAsync();
                }
            }

            await FinishPendingWorkAsync();
        }
    }

    /// <summary>
    /// Gives out consecutive run ids starting from runId. Example: starting at 1 with three tables
    /// gives 1, 2 and 3, and leaves runId at 4.
    /// </summary>
    private sealed class RunIdAssigner
    {
        public MetadataLoader Planner;

        public WorkItemState[] WorkItems;

        public int runId;

        internal void AssignTable(ReplicationTable table)
        {
            // Keys are resolved against the table found by source name in the database that owns
            // this table.
            table.ResolveKeys(Planner.GetDatabaseForTable(table).FindTable(table.GetSourceName()));
        }

        internal bool HasWorkItem(ReplicationTable table)
        {
            var matcher = new TableWorkItemMatcher();
            matcher.Table = table;
            // True when any item in WorkItems matches the table through TableWorkItemMatcher;
            // WorkItems must be set.
            return WorkItems.Any(matcher.MatchesTable);
        }

        internal void AssignRunId(ReplicationTable table)
        {
            // Configuration comes before the id is stored. The same id goes to the progress
            // statistics and to both comparison stat objects, so all of them carry the same id.
            table.ConfigureForOperation(Planner.metaContext.GetProjectType(), Planner.GetOperation(), Planner.replicationOptions);
            table.SetRunId(runId);
            table.GetProgressCounters().GetResult().IdRunTable = runId;
            table.GetComparisonStats().IdRunTable = runId;
            table.GetComparisonStatsBackup().IdRunTable = runId;
            runId++;
        }
    }

    private sealed class ForeignKeyGraph
    {
        public List<TableFkInfo> ForeignKeys;

        public ReplicationTable[] Tables;

        internal bool IsNotReferenced(QualifiedName name)
        {
            // True when no key references name, which includes an empty list.
            return ForeignKeys.All(c => c.ForeignTableName != name);
        }

        /// <summary>
        /// Lazily yields the referenced tables of keys declared on name, so changes to ForeignKeys
        /// made before enumeration are seen.
        /// </summary>
        internal IEnumerable<QualifiedName> GetReferencingTables(QualifiedName name)
        {
            return ForeignKeys
                .Where(c => c.TableName == name)
                .Select(g => g.ForeignTableName);
        }

        internal ReplicationTable FindTable2(QualifiedName name)
        {
            // Returns the first table with this target name, or null.
            return Tables.FirstOrDefault(c => c.GetTargetName() == name);
        }

        internal ReplicationTable FindTableDefinition(QualifiedName name)
        {
            return Tables.FirstOrDefault(c => c.GetTargetName() == name);
        }
    }

    private sealed class ForeignKeyTargetFilter
    {
        public QualifiedName TableName;

        internal bool ReferencesTable(TableFkInfo foreignKey)
        {
            // Compares with Equals, the same test DropTableCascade uses.
            return foreignKey.ForeignTableName.Equals(TableName);
        }
    }

    private async Task DisconnectAsync()
    {
        // Sets the disconnect stage, completes the run, runs the stage and reports its result, in
        // that order. Any exception from these steps is caught and not rethrown, so callers never
        // see a failure here.
        try
        {
            SetCurrentStage(ProgressStage.Disconnecting);
            await BeginStageAsync();
            ResultTuple result = await RunCurrentStageAsync();
            await OnStageCompletedAsync(result);
        }
        catch
        {
        }
    }

    private sealed class ColumnMatchFilter
    {
        public IndexDefinition.IndexColumnSpec Column;

        internal bool MatchesName(ColumnDefinition column)
        {
            // Exact name match between a column definition and the spec's Name.
            return column.GetColumnName() == Column.Name;
        }
    }

    private sealed class StringHolder
    {
        public string Value;

        /// <summary>
        /// An index that starts with the held column.
        /// </summary>
        internal bool MatchesIndex(IndexDefinition index) => index.CustomizedColumns.FirstOrDefault()?.Name == Value;
    }

    private sealed class ExternalProcessRunner
    {
        public string FileName;

        public int ExitCode;

        /// <summary>
        /// Starts FileName with default settings and blocks until it exits. Process.Start can
        /// return null when no new process is started, and then ExitCode keeps its earlier value,
        /// zero by default.
        /// </summary>
        internal void Run()
        {
            using (Process process = Process.Start(FileName))
            {
                process?.WaitForExit();
                if (process != null)
                {
                    ExitCode = process.ExitCode;
                }
            }
        }
    }
}
