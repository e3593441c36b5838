/*
 * Plans and queues the database-copy steps and builds per-table index definitions for the target.
 * Work items go onto a queue through EnqueueSourceTarget, and WaitForIdleAsync holds the caller
 * until that queue drains, so a wait after each item makes the items run in the order given.
 * MigrateThroughIntermediateAsync takes a snapshot of table state, overrides the options and
 * replicates into an intermediate database. It then restores that state and replicates again into
 * the primary database. ReplicateTablesState carries the table set, the target database, the
 * owning planner and the settings into per-table callbacks, and the small nested classes hold
 * captured values for predicates.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter;
using MetaAdapter.Base.Import;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using Util.Options.Model;
using TableStateSnapshot = (TableReplicationConfig Table, Meta.QualifiedName TargetName, bool ManuallyMapped, ReplicationEngine.TableCreationStatus Status, ReplicationEngine.Options.TableCreation TableCreation, System.Collections.Immutable.ImmutableArray<CustomizedColumn> Columns);
using Helper = Util.Helper;

public sealed partial class ReplicationPlanner
{
    /// <summary>
    /// Resolves each name to its selected table and keeps those that pass IsMappingAvailable. It
    /// queues one TruncateTable work item per table. With shouldAwait set, it waits after every
    /// item, so one finishes before the next is queued. Otherwise all items are queued at once and
    /// waited on together.
    /// </summary>
    private async Task DropTablesAsync(IEnumerable<QualifiedName> names, bool shouldAwait)
    {
        TableReplicationConfig[] tables = names.Select(this.FindSelectedTable)
            .Where(DelegateCache.Instance.IsMappingAvailable)
            .ToArray();
        foreach (TableReplicationConfig table in tables)
        {
            // The mapping pairs the source name with the target name and is the only table
            // information the truncation item receives.
            NameMapping mapping = new NameMapping();
            mapping.SetSourceName(table.Name);
            mapping.SetTargetName(table.TargetName);
            WorkItem2 workItem = new WorkItem2 { Type = WorkItemType.TruncateTable, Context = this.GetStorage() };
            // GetRetryCount is the same key passed to ReportMessage and ReportError elsewhere
            // here, so it ties the work item to that table's messages.
            workItem.SetTargetId(table.GetRetryCount());
            workItem.SetTruncation(mapping);
            this.EnqueueSourceTarget(workItem);
            if (shouldAwait)
            {
                await this.WaitForIdleAsync();
            }
        }
        // Runs even when shouldAwait is false, so no truncation is still pending when the task
        // completes.
        await this.WaitForIdleAsync();
    }

    /// <summary>
    /// Queues one CreateSequence work item per table that passes HasCreatedIncrementingColumn. It
    /// always returns Success, because per-table problems are only reported.
    /// </summary>
    private async Task<ResultTuple> CreateSequencesAsync()
    {
        TableReplicationConfig[] tables = this.GetTables()
            .Where(DelegateCache.Instance.HasCreatedIncrementingColumn)
            .ToArray();
        // The sub-task count includes tables that are later skipped for lacking a single target
        // name.
        this.Notifier.SetCounter(tables.Length);
        foreach (TableReplicationConfig table in tables)
        {
            string sequenceName = GetSingleTargetName(table);
            // With no single target name there is nothing to call the sequence, so the table is
            // reported under its key and skipped.
            if (sequenceName == null)
            {
                this.ReportMessage(
                    table.GetRetryCount(),
                    $"{StringResources.GetString(-1029293207)}{table.TargetName}{StringResources.GetString(-1029293131)}");
            }
            else
            {
                WorkItem2 workItem = new WorkItem2 { Type = WorkItemType.CreateSequence, Context = this.GetStorage() };
                workItem.SetTargetId(table.GetRetryCount());
                // The identity carries the engine type, both table names and the sequence name as
                // its alias.
                ObjectIdentity sequence = new ObjectIdentity { Engine = this.GetEngine().Type };
                sequence.SetTarget(table.Name);
                sequence.SetName(table.TargetName);
                sequence.SetAlias(sequenceName);
                workItem.SetSequence(sequence);
                this.EnqueueSourceTarget(workItem);
            }
        }
        await this.WaitForIdleAsync();
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> DropExistingTablesAsync()
    {
        // When the primary database uses file streaming, the whole step is skipped and nothing is
        // truncated.
        if (this.GetPrimaryDatabase().UsesFileStreaming)
        {
            return ResultTuple.Success;
        }
        QualifiedName[] names = this.GetTables()
            .Where(DelegateCache.Instance.IsActiveAndUsable)
            .Select(DelegateCache.Instance.GetMappingTargetName)
            .ToArray();
        // One sub-task per name, covering both batches below.
        this.Notifier.SetCounter(names.Length);
        // Names that pass AllForeignKeysSatisfied form the first batch, which is queued without
        // per-item waits. The rest are sorted with GetReferencingTables, reversed, and run one at
        // a time, so they finish in exactly that reversed order.
        QualifiedName[] independentNames = names.Where(this.AllForeignKeysSatisfied).ToArray();
        QualifiedName[] dependentNames = names.Except(independentNames)
            .SortByDependencies(this.GetReferencingTables, false)
            .Reverse()
            .ToArray();
        await this.DropTablesAsync(independentNames, false);
        await this.DropTablesAsync(dependentNames, true);
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> MigrateThroughIntermediateAsync()
    {
        // Keeps export tables that pass both IsDataCopyEnabled and IsExcludedFromExport and sorts
        // them by name. With none left, it returns before any connection is opened.
        IEnumerable<TableReplicationConfig> candidates = this.GetTablesToExport();
        candidates = candidates.Where(DelegateCache.Instance.IsDataCopyEnabled);
        candidates = candidates.Where(this.IsExcludedFromExport);
        TableReplicationConfig[] tables = candidates.OrderBy(a => a.Name).ToArray();
        if (tables.Length == 0)
        {
            return ResultTuple.Success;
        }
        this.Notifier.SetCounter(tables.Length);
        // The charset is the first resource value unless some database reports a non-empty charset
        // that differs from it, in which case the second resource value is used.
        string charset = this.GetDatabases().Any(
                a => a.Info.Charset.HasContent() && a.Info.Charset != StringResources.GetString(-1029289500))
            ? StringResources.GetString(-1029292528)
            : StringResources.GetString(-1029289500);
        // The importer registered for this engine kind derives the intermediate connection from
        // the primary database's connection info and the chosen charset.
        ConnInfo intermediateInfo = IDataImporter.Creators[this.GetEngineKind()]
            .GetIntermediateConnInfo(this.GetPrimaryDatabase().Info, charset);
        IDatabase database = Creator.NewDatabase(intermediateInfo);
        database.EngineTypeIntermediate = this.GetEngineKind();
        database.Connect();
        // Captures each table's target name, mapping flag, status, creation mode and column list
        // before anything below changes them. The restore step and the name lookups after the
        // first pass read from this snapshot.
        TableStateSnapshot[] tableStates = tables.Select<TableReplicationConfig, TableStateSnapshot>(
                a => (a, a.TargetName, a.ManuallyMapped, a.Status.TableStatus(), a.TableCreation, a.GetColumns().ToImmutableArray()))
            .ToArray();
        foreach (TableReplicationConfig table in tables)
        {
            foreach (CustomizedColumn column in table.GetColumns())
            {
                // Falls back to the default ColumnType when the source column or its data type is
                // missing, and the same value is stamped on both the original and the source
                // column.
                ColumnType finalType = column.SourceColumn?.DataType?.ColumnType ?? default;
                if (column.OriginalColumn is not null)
                {
                    column.OriginalColumn.EventualFinalType = finalType;
                    // For manually mapped tables whose source type is known, meaning not the
                    // default, the original column's DataType is also kept as DataTypeEventual.
                    if (table.ManuallyMapped)
                    {
                        ColumnDataType dataType = column.SourceColumn?.DataType;
                        if (dataType is not null && dataType.ColumnType != default)
                        {
                            column.OriginalColumn.DataTypeEventual = column.OriginalColumn.DataType;
                        }
                    }
                }
                if (column.SourceColumn is not null)
                {
                    column.SourceColumn.EventualFinalType = finalType;
                }
            }
        }
        // ResetToRecreate runs on the snapshot entries before CacheColumns runs on the live
        // tables.
        ReadOnlySpanExtensions.ForEach<TableStateSnapshot>(tableStates, DelegateCache.Instance.ResetToRecreate);
        ReadOnlySpanExtensions.ForEach<TableReplicationConfig>(tables, DelegateCache.Instance.CacheColumns);
        // The three option values are saved here and written back after the first pass. Meanwhile
        // the overrides force recreate, copy everything and an empty table filter.
        TableCreation savedTableCreation = this.Options.TableCreation;
        DataCopying savedDataCopying = this.Options.DataCopying;
        string savedFilter = this.Options.GetFilterText();
        ((OptionValue<TableCreation>)this.Options.Model.TableCreation).Value = TableCreation.Recreate;
        ((OptionValue<DataCopying>)this.Options.Model.DataCopying).Value = DataCopying.Everything;
        ((OptionValue<string>)this.Options.Model.ThreadPrefixOption()).Value = string.Empty;
        try
        {
            try
            {
                // The first pass targets the intermediate database, with the whole catalog as context and
                // only the selected tables as work.
                await this.ReplicateTablesAsync(database, this.Catalog.GetTables().ToArray(), tables, true);
                foreach (TableReplicationConfig table in tables)
                {
                    NameMatcher matcher = new NameMatcher();
                    matcher.table = table;
                    // First throws InvalidOperationException if no snapshot entry matches the table, and
                    // likewise at the column lookup below.
                    IReadOnlyList<CustomizedColumn> originalColumns = tableStates.First(matcher.HasName).Columns;
                    foreach (CustomizedColumn column in matcher.table.GetColumns())
                    {
                        ColumnBinding binding = new ColumnBinding();
                        binding.target = column;
                        CustomizedColumn original = originalColumns.First(binding.MatchesName);
                        // On Synapse engines, the target column name is sanitized for the storage format
                        // of the primary database; elsewhere it is kept unchanged.
                        string targetName = this.GetEngineKind().IsSynapseEngine()
                            ? SynapseEngine.SanitizeColumnName(
                                binding.target.TargetName,
                                this.GetPrimaryDatabase().Info.StorageConnInfo.StorageFormat)
                            : binding.target.TargetName;
                        binding.target.TargetName = targetName;
                        if (binding.target.SourceColumn is not null)
                        {
                            // The source column is renamed to the final target name. Its eventual type
                            // comes from the snapshot column of the same name, or the default when that
                            // column has no source column.
                            binding.target.SourceColumn.Name = targetName;
                            binding.target.SourceColumn.EventualFinalType = original.SourceColumn?.EventualFinalType ?? default;
                        }
                    }
                }
            }
            finally
            {
                ReadOnlySpanExtensions.ForEach<TableStateSnapshot>(
                    tableStates,
                    a =>
                    {
                        // Restores target name, status, mapping flag and creation mode from the snapshot,
                        // undoing whatever the first pass and ResetToRecreate changed.
                        a.Table.TargetName = a.TargetName;
                        a.Table.Status.SetTableStatus(a.Status);
                        a.Table.ManuallyMapped = a.ManuallyMapped;
                        a.Table.TableCreation = a.TableCreation;
                    });
                ((OptionValue<TableCreation>)this.Options.Model.TableCreation).Value = savedTableCreation;
                ((OptionValue<DataCopying>)this.Options.Model.DataCopying).Value = savedDataCopying;
                ((OptionValue<string>)this.Options.Model.ThreadPrefixOption()).Value = savedFilter;
            }
            // The sequence is post-processing, then ApplyColumnTargets, then the second pass into the
            // primary database, then RestoreTargetName.
            await this.RunPostProcessAsync();
            ReadOnlySpanExtensions.ForEach<TableStateSnapshot>(tableStates, DelegateCache.Instance.ApplyColumnTargets);
            await this.ReplicateTablesAsync(this.GetPrimaryDatabase(), this.Catalog.GetTables().ToArray(), tables, true);
            ReadOnlySpanExtensions.ForEach<TableStateSnapshot>(tableStates, DelegateCache.Instance.RestoreTargetName);
        }
        finally
        {
            database.Disconnect();
        }
        return ResultTuple.Success;
    }

    /// <summary>
    /// Holds a name for a predicate. Matches compares it with the column's Name, not its
    /// TargetName, using ordinal string equality.
    /// </summary>
    private sealed class NameLookupClosure
    {
        public string TargetName;

        internal bool Matches(CustomizedColumn column)
        {
            return column.Name == this.TargetName;
        }
    }

    /// <summary>
    /// Shared state for one index. Source column names go into IndexColumns and target names into
    /// TargetIndexColumns, with the same sort direction, so the two lists stay parallel.
    /// </summary>
    private sealed class IndexColumnBuilder
    {
        public TableReplicationConfig Table;
        public TableColumn Column;
        public Meta.Model.Index Index;
        public List<IndexDefinition3.ColumnSpec> IndexColumns;
        public List<IndexDefinition3.ColumnSpec> TargetIndexColumns;
        public ReplicateTablesState Context;

        internal CustomizedColumn FindColumnByName(string name)
        {
            // Returns null when no column has that name, and the first match when names repeat.
            return this.Table.GetColumns().FirstOrDefault(c => c.Name == name);
        }

        internal bool IsIndexable(CustomizedColumn column)
        {
            // Indexability is decided by the engine on the type that Column parses from the
            // candidate's target data type name. IsNotIndexable below is its exact negation.
            return this.Context.Owner.GetEngine().Indexable(this.Column.ParseTypeName(column.TargetDataTypeName));
        }

        internal void AddIndexColumn(CustomizedColumn column)
        {
            IndexColumnMatcher matcher = new IndexColumnMatcher();
            matcher.Column = column;
            // A column that is not part of the index adds nothing to either list, which keeps both
            // lists the same length.
            IndexColumn indexColumn = this.Index.Columns.FirstOrDefault(matcher.MatchesIndexColumn);
            if (indexColumn is not null)
            {
                this.IndexColumns.Add(new IndexDefinition3.ColumnSpec(matcher.Column.Name, indexColumn.SortDirection));
                this.TargetIndexColumns.Add(new IndexDefinition3.ColumnSpec(matcher.Column.TargetName, indexColumn.SortDirection));
            }
        }

        internal bool IsNotIndexable(CustomizedColumn column)
        {
            return !this.Context.Owner.GetEngine().Indexable(this.Column.ParseTypeName(column.TargetDataTypeName));
        }
    }

    private sealed class TableNameFilter
    {
        public WorkItem2 WorkItem;

        /// <summary>
        /// Matches on EqualsSimple between the table's source name and the work item's qualified
        /// name.
        /// </summary>
        internal bool MatchesTable(TableReplicationConfig table)
        {
            return table.Name.EqualsSimple(this.WorkItem.GetQualifiedName());
        }
    }

    private sealed partial class ReplicateTablesState
    {
        public TableReplicationConfig[] Tables;
        public IDatabase Database;
        public ReplicationPlanner Owner;
        public ConversionRequest Settings;

        internal void ApplyTableScope(TableReplicationConfig table)
        {
            // Receives the whole table set, so foreign key types can be resolved against the other
            // tables in the same run.
            table.ApplyForeignKeyTypes(this.Tables);
        }

        internal void CreateTable(TableReplicationConfig table)
        {
            try
            {
                // A missing target under ExpectExisting only marks the status
                // FailedFindingExisting, and mapping still proceeds below.
                if (this.Database.FindTableExisting(table.TargetName, table.Name.Parent) is null
                    && table.TableCreation == TableCreation.ExpectExisting)
                {
                    table.Status.SetTableStatus(TableCreationStatus.FailedFindingExisting);
                }
                // ResolveTable's first item is the source database. When it is null, the table is
                // left unmapped.
                IDatabase sourceDatabase = this.ResolveTable(table, StringResources.GetString(-1029292391), true).Item1;
                if (sourceDatabase is not null)
                {
                    table.MapToTarget(this.Owner.Catalog.Type, this.Owner.Options, sourceDatabase, this.Database, this.Settings);
                }
            }
            catch (Exception ex)
            {
                // Errors are reported under the table's key and swallowed, so one table's failure
                // does not stop the others.
                this.Owner.ReportError(table.GetRetryCount(), StringResources.GetString(-1029292391), ex);
            }
        }

        internal void CreateIndexes(TableReplicationConfig table)
        {
            try
            {
                // Whether ResolveTable proceeds depends on the catalog's CreateIndexes setting.
                // Its second item is the source table, and null means no indexes are built.
                Meta.Model.Table sourceTable = this.ResolveTable(
                        table,
                        StringResources.GetString(-1029292412),
                        this.Owner.Catalog.GetProjectSettings().CreateIndexes)
                    .Item2;
                if (sourceTable is null)
                {
                    return;
                }
                this.CreateTableIndexes(table, sourceTable);
            }
            catch (Exception ex)
            {
                this.Owner.ReportError(table.GetRetryCount(), StringResources.GetString(-1029292412), ex);
            }
        }

        internal void CreateTableIndexes(TableReplicationConfig table, Meta.Model.Table sourceTable)
        {
            // Clears earlier definitions so that calling this again does not duplicate indexes.
            table.ClearIndexes();
            bool isSynapse = this.Owner.GetEngineKind().IsSynapseEngine();
            // A columnstore index is used only when the table asks for a clustered columnstore, no
            // source index fails IsIndexNotExcluded, and the engine is not Synapse. It is then
            // added once, before the source indexes.
            bool useColumnstore = table.GetTableIndexing() == TableIndexing.ClusteredColumnstoreIndex
                && sourceTable.Indexes.All(DelegateCache.Instance.IsIndexNotExcluded)
                && !isSynapse;
            if (useColumnstore)
            {
                this.ReplicateIndex(table);
            }
            foreach (Meta.Model.Index index in sourceTable.IndexesSortedByImportance)
            {
                try
                {
                    // A table can hold only one clustered index, so under columnstore every
                    // primary or clustered source index becomes nonclustered. These assignments
                    // change the source model's index objects themselves.
                    if (useColumnstore)
                    {
                        if (index.Type.IsPrimary())
                        {
                            index.SubType = IndexSubType.NonClustered;
                        }
                        if (index.SubType.IsClustered())
                        {
                            index.SubType = IndexSubType.NonClustered;
                        }
                    }
                    // Applies only to primary keys when the table's creation mode is the enum's
                    // default value and the engine is not Synapse.
                    if (index.IsPrimary && table.TableCreation == default && !isSynapse)
                    {
                        foreach (string columnName in index.ColumnNames)
                        {
                            CustomizedColumn column = table.FindColumnByName(columnName);
                            if (column == null)
                            {
                                Helper.DebugLog(
                                    StringResources.GetString(-1029292412),
                                    $"{StringResources.GetString(-1029292365)}{columnName}{StringResources.GetString(-1029292384)}{table.Name}{StringResources.GetString(-1029266750)}",
                                    (string)null);
                            }
                            else if (!this.Database.SupportsNullablePrimaryKey && !column.TargetNotNull)
                            {
                                index.Type = IndexType.Unique;
                                index.SubType = IndexSubType.NonClustered;
                                this.Owner.ReportMessage(
                                    table.GetRetryCount(),
                                    $"{StringResources.GetString(-1029292412)}{StringResources.GetString(-1029292349)}{index.Name}{StringResources.GetString(-1029292306)}{table.Name}{StringResources.GetString(-1029293797)}");
                            }
                        }
                    }
                    // Indexes that BuildIndex returns null for are skipped, and on Vertica so are
                    // primary and unique definitions.
                    IndexDefinition3 definition = this.BuildIndex(table, index);
                    if (definition == null)
                    {
                        continue;
                    }
                    if (this.Owner.GetEngine().Type.IsVerticaEngine() && definition.Type.IsPrimaryAndUnique())
                    {
                        continue;
                    }
                    table.AddIndex(definition);
                }
                catch (Exception ex)
                {
                    // The try block is per index, so one failing index is reported with its name
                    // and the loop continues.
                    this.Owner.ReportError(table.GetRetryCount(), StringResources.GetString(-1029293708) + index.Name, ex);
                }
            }
        }
    }
}
