/*
 * Plans and queues the load of each table, then creates the target's constraints once the load is
 * done. LoadEachTableAsync takes each table's columns and expressions and picks a load mode. It
 * lets MergeKeyColumns adjust self-referencing key columns, then passes the table to LoadTables,
 * which queues one load per partition or per slice. Tables adjusted this way are filled in later
 * by LoadTablesAsync. It narrows their column selection to keys and self-referencing columns,
 * compares the data, then restores the selection it saved. BatchSize is shared state:
 * MergeKeyColumns raises it and LoadEachTableAsync reports it as the step count.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Util;
using Util.Extensions;

#nullable enable

public sealed partial class ReplicationPlanner
{
    private sealed partial class DataMigrator
    {
        /// <summary>
        /// Drops nullable self-referencing key columns from the load and maps the key expressions of the others
        /// </summary>
        internal void MergeKeyColumns(TableReplicationConfig table, List<TableColumn> targetColumns, List<TableColumn> sourceColumns, List<string> expressions)
        {
            // These gates, together with the one below, match the filter in LoadTablesAsync, so
            // every table changed here is one that LoadTablesAsync compares later.
            if (!Engine.GetPrimaryDatabase().IsRelational || !Engine.Options.HandleSelfReferencingKeys())
            {
                return;
            }

            if (!table.HasSelfReferencingConstraint() || table.LoadMode == LoadMode.TableTruncateInsert || table.GetComparisonKey().Length == 0)
            {
                return;
            }

            var constraints = table.GetConstraints();
            var selfReferencingColumns = constraints
                .Where(DelegateCache.Instance.IsSelfReferencingKey)
                .SelectMany<ColumnMapping, string>(DelegateCache.Instance.GetSourceColumns)
                .ToHashSet();

            if (selfReferencingColumns.Count == 0)
            {
                return;
            }

            // Adds two progress steps for each table that has self-referencing columns; it is not
            // reset here, so it grows with every such table.
            BatchSize += 2;

            // Walks backwards so RemoveAt never shifts an index not yet visited; the three lists
            // are index-aligned and must have the same length, since the bound comes from
            // targetColumns but sourceColumns is indexed.
            for (var i = targetColumns.Count - 1; i >= 0; i--)
            {
                var context = new ColumnContext { Column = sourceColumns[i] };

                if (!selfReferencingColumns.Contains(context.Column.Name))
                {
                    continue;
                }

                // A not-null column stays in the load; its expression is copied from the matching
                // foreign column of its constraint.
                if (context.Column.NotNull)
                {
                    // Only the first constraint using this column as a source is used; with none,
                    // the column is left unchanged.
                    var matcher = new ForeignKeyColumnMatcher { Key = constraints.FirstOrDefault(context.HasSourceColumn) };

                    if (matcher.Key == null)
                    {
                        continue;
                    }

                    // Visits each column pair of the key in turn; a pair is skipped when either
                    // column is absent from sourceColumns.
                    for (matcher.ColumnIndex = 0; matcher.ColumnIndex < matcher.Key.SourceColumns.Length; matcher.ColumnIndex++)
                    {
                        var sourceColumn = sourceColumns.FirstOrDefault(matcher.MatchesSourceColumn);
                        var foreignColumn = sourceColumns.FirstOrDefault(matcher.MatchesForeignColumn);

                        if (sourceColumn is not null && foreignColumn is not null)
                        {
                            // Positions come from IndexOf, so if a key maps column A to column B,
                            // A's slot receives B's expression.
                            expressions[sourceColumns.IndexOf(sourceColumn)] = expressions[sourceColumns.IndexOf(foreignColumn)];
                        }
                    }
                }
                else
                {
                    // A nullable self-referencing column is removed from all three lists, so the
                    // load leaves it out and the later comparison pass supplies it.
                    sourceColumns.RemoveAt(i);
                    targetColumns.RemoveAt(i);
                    expressions.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Compares the data of tables with self-referencing keys and restores their column selection afterwards
        /// </summary>
        internal async Task LoadTablesAsync()
        {
            if (!Engine.GetPrimaryDatabase().IsRelational || !Engine.Options.HandleSelfReferencingKeys())
            {
                return;
            }

            // Ordered by name so tables are processed in a stable order.
            var sortedTables = Tables
                .Where(table => table.HasSelfReferencingConstraint() && table.LoadMode != LoadMode.TableTruncateInsert && table.GetComparisonKey().Length != 0)
                .OrderBy(table => table.Name)
                .ToArray();

            if (sortedTables.Length == 0)
            {
                return;
            }

            // Saves each table's current selection by name before it is changed below, so it can
            // be restored after the comparison.
            var selectionPairs = sortedTables
                .Select(table => (table.Name, table.GetSelectedColumns().Select(column => column.Name)))
                .ToArray();

            foreach (var table in sortedTables)
            {
                // This query is lazy and is re-run for every column tested against it.
                var selfReferences = table.GetConstraints().Where(DelegateCache.Instance.IsSelfReferencingRelation);

                foreach (var column in table.GetColumns())
                {
                    var filter = new ForeignKeyColumnFilter { ForeignKeyTable = column };
                    // Every column is set, not only added: it stays selected only if it is in the
                    // comparison key or matches a self-referencing relation, so the comparison
                    // touches just those columns.
                    filter.ForeignKeyTable.Selected = table.GetComparisonKey().Contains(filter.ForeignKeyTable.OriginalColumn.Name)
                                                      || selfReferences.Any(filter.IsForeignKeyColumnMatch);
                }
            }

            // Analysis runs first, then progress is reported, and only then is the data compared.
            await LoadOrchestrator.AnalyzeTablesAsync(Engine.Catalog, sortedTables, Engine.GetContext(), false, DefaultComparisonOptions);
            await Engine.Notifier.OnStageEndAsync(new ProgressReport(ProgressStage.Copying, ResultTuple.Success, TimeSpan.Zero));
            await Engine.CleanupTableFkAsync(DefaultComparisonOptions, sortedTables);

            foreach (var table in sortedTables)
            {
                var filter = new TableNameFilter2 { Table = table };
                // A match is always found because the saved pairs were built from the same table
                // array.
                var selection = selectionPairs.FirstOrDefault(filter.IsNameMatch);

                // Columns that were selected before get true and all others get false, which
                // undoes the narrowing done above.
                filter.Table.GetColumns().ForEach(column => column.Selected = selection.Item2.Contains(column.Name));
            }
        }

        /// <summary>
        /// Queues the loads of a table, split per partition or per slice
        /// </summary>
        internal void LoadTables(TableReplicationConfig table, IReadOnlyCollection<TableColumn> sourceColumns, IReadOnlyCollection<TableColumn> targetColumns, LoadMode loadMode, string[] loadOptions)
        {
            // The planner carries the shared inputs that its slice helpers read.
            var planner = new SliceLoadPlanner
            {
                context = this,
                table = table,
                sourceColumns = sourceColumns,
                targetColumns = targetColumns,
                loadOptions = loadOptions,
                loadMode = loadMode
            };

            planner.database = Engine.GetTableDatabase(planner.table);
            planner.partitionTable = planner.database.FindTable(planner.table.Name);
            planner.isPartitioned = planner.table.GetPartitionCount() > 1;
            // Slicing applies only when the option is on and the table has a partitioning
            // descriptor with a non-default type.
            planner.isSliced = Engine.Options.GetPartitionedCopy()
                               && planner.partitionTable?.Partitioning?.Descriptor is { } descriptor
                               && descriptor.Type != default;

            // Partitioned or unsliced tables are handled per partition number, from 1 to the
            // partition count.
            if (planner.isPartitioned || !planner.isSliced)
            {
                for (var partition = 1; partition <= planner.table.GetPartitionCount(); partition++)
                {
                    var status = planner.BuildSliceStatus(partition);
                    var slices = planner.RunSliceQuery(partition, status, null);

                    status.Slices = slices.Length;
                    // The record estimate is split evenly, so 1,000,000 records over 4 slices
                    // gives each slice 250,000.
                    status.RecordsTotal /= slices.Length;

                    for (var i = 0; i < slices.Length; i++)
                    {
                        // Each slice gets its own copy of the status, so changes made while
                        // queuing one slice don't reach the others.
                        var sliceStatus = ObjectExtensions.Clone(status);
                        sliceStatus.LoadMode = planner.loadMode;
                        planner.QueueSliceLoads(sliceStatus, slices[i], i);
                    }
                }

                return;
            }

            // Reached only when the table is sliced and not partitioned, so the partition table is
            // known to exist; each partitioning expression expands into one or more slice entries.
            var whereExpressions = planner.database
                .PartitioningWhereExpressions(planner.partitionTable!.Partitioning.Descriptor)
                .SelectMany<string, string>(planner.ListSliceFiles)
                .ToArray();

            // Partition 0 stands for the whole table in this branch.
            var total = planner.BuildSliceStatus(0);
            total.Slices = whereExpressions.Length;
            total.RecordsTotal /= whereExpressions.Length;
            total.LoadMode = planner.loadMode;

            for (var i = 0; i < whereExpressions.Length; i++)
            {
                planner.QueueSliceLoads(ObjectExtensions.Clone(total), whereExpressions[i], i);
            }
        }

        /// <summary>
        /// Prepares and queues the load of each table
        /// </summary>
        internal async Task LoadEachTableAsync(IEnumerable<TableReplicationConfig> tables, bool isSingleWorker)
        {
            // The engine can force single-worker mode even when the caller did not ask for it.
            isSingleWorker |= Engine.GetEngine().IsSingleWorkerLoadEngine();

            foreach (var table in tables)
            {
                try
                {
                    var database = Engine.GetTableDatabase(table);

                    // Tables whose database exports are skipped here.
                    if (database is IExportDatabase { ShouldExport: true })
                    {
                        continue;
                    }

                    var sourceColumns = table.GetSourceTableColumns().ToList();
                    var targetColumns = table.GetTargetTableColumns().ToList();

                    // A table with any column of unknown type is reported and skipped.
                    if (targetColumns.Any(DelegateCache.Instance.HasUnknownColumnType))
                    {
                        Engine.ReportError(table.GetRetryCount(), $"{StringResources.GetString(-1029292074)}{table.Name}{StringResources.GetString(-1029266750)}", null);
                        continue;
                    }

                    // The mode is chosen from the target data types, then overridden. ForceCopy
                    // turns any non-bulk mode into Insert, and hierarchical databases on both
                    // sides take precedence last.
                    table.LoadMode = Engine.GetPrimaryDatabase().OptimalLoadMode(table.GetTargetDataTypes());

                    if (ForceCopy && table.LoadMode != LoadMode.BulkInsert && table.LoadMode != LoadMode.BulkCopy)
                    {
                        table.LoadMode = LoadMode.Insert;
                    }

                    if (database.IsHierarchical && Engine.GetPrimaryDatabase().IsHierarchical)
                    {
                        table.LoadMode = LoadMode.Hierarchical;
                    }

                    var expressions = table.GetSourceColumnExpressions(database).ToList();

                    // This must run before LoadTables, because it edits the column and expression
                    // lists and raises BatchSize.
                    MergeKeyColumns(table, targetColumns, sourceColumns, expressions);
                    Engine.Notifier.SetCounter(BatchSize);
                    LoadTables(table, sourceColumns, targetColumns, table.LoadMode, expressions.ToArray());

                    // In single-worker mode the engine drains before the next table, so tables
                    // load one at a time.
                    if (isSingleWorker)
                    {
                        await Engine.WaitForIdleAsync();
                    }
                }
                catch (Exception ex)
                {
                    // A failure is reported per table and does not stop the remaining tables.
                    Engine.ReportError(table.GetRetryCount(), ex.Message + StringResources.GetString(-1029292059), null);
                }
            }
        }
    }

    /// <summary>
    /// Reads the basic metadata of the target
    /// </summary>
    public async Task<ResultTuple> VersionInstall()
    {
        // When the option is set, nothing is queued and Success is returned at once.
        if (Options.SkipTargetMetadataRead())
        {
            return ResultTuple.Success;
        }

        var request = new MetadataRequest { IsTarget = true };
        request.AddSection(MetadataSection.TargetBasic);

        var work = new WorkItem2 { Type = WorkItemType.ReadMetadata };
        work.SetMetadata(request);

        // The read is queued and then awaited to idle; the result is Success whether or not the
        // read finds anything.
        EnqueueSourceTarget(work);
        Notifier.SetCounter(1);

        await WaitForIdleAsync();

        return ResultTuple.Success;
    }

    private async Task<ResultTuple> UpdateTargetMetadata()
    {
        // Skipped for file streaming unless the engine is Sqlite, and always skipped for BigQuery
        // and Snowflake.
        var skip = GetPrimaryDatabase().UsesFileStreaming && GetEngine().Type != EngineType.SQLite;

        if (!skip)
        {
            skip = GetEngine().Type is EngineType.BigQuery or EngineType.Snowflake;
        }

        if (skip)
        {
            return ResultTuple.Success;
        }

        var pending = GetPendingForeignKeys();
        // One progress step is set for each pending foreign key.
        Notifier.SetCounter(pending.Count);

        // Archival engines apply the pending keys; all others restore them.
        if (GetEngine().IsArchival())
        {
            await CreateForeignKeysAsync(pending);
        }
        else
        {
            await ProcessTablesAsync(pending);
        }

        return ResultTuple.Success;
    }

    private async Task CreateForeignKeysAsync(List<(TableReplicationConfig, ColumnMapping)> pairs)
    {
        foreach (var (table, mapping) in pairs)
        {
            var builder = new ForeignKeyBuilder { ForeignKeyInfo = BuildForeignKey(table, mapping) };

            // Pairs for which no foreign key can be built are skipped.
            if (builder.ForeignKeyInfo == null)
            {
                continue;
            }

            // One column model is built for each parent column of the key.
            var columns = builder.ForeignKeyInfo.GetParentColumns()
                .Select<string, FkColumnModel>(builder.CreateFkColumnModel)
                .ToImmutableArray();

            var foreignKey = new FkModel
            {
                Name = (QualifiedNameModel)builder.ForeignKeyInfo.GetChildAlias(),
                Type = ConstraintType.ForeignKey,
                Columns = columns,
                FkTableName = (QualifiedNameModel)builder.ForeignKeyInfo.GetReferencedTable(),
                PkTableName = (QualifiedNameModel)builder.ForeignKeyInfo.GetChildTable(),
                UpdateAction = builder.ForeignKeyInfo.GetOnUpdateAction(),
                DeleteAction = builder.ForeignKeyInfo.GetOnDeleteAction()
            };

            // Each constraint is awaited before the next one is created, so constraints are
            // created one at a time.
            await GetPrimaryDatabase().ConstraintCreate(foreignKey);
        }
    }
}
