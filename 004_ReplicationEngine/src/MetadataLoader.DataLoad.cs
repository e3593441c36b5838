/*
 * Resolves per-table source and target filters from cut-off values, then turns each eligible table
 * into queued load slices. PrepareLoadAsync builds the WHERE clauses on the shared table objects,
 * which later export reads. LoadBatch.ExportTablesAsync picks a load mode per table and trims or
 * rewrites self-referencing key columns through MergeSelfReferences. It then hands the table to
 * LoadPartitions, which splits the work by partition descriptor or partition number.
 * PrepareTablesAsync relaxes nullability on self-referencing tables around a comparison run and
 * afterwards restores it from a snapshot taken first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using ReplicationEngine;
using Util;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    public async Task<ResultTuple> PrepareLoadAsync()
    {
        // Every table's filters are reset first, so a filter built for an earlier load cannot
        // carry into this one.
        this.SetTemperature(StorageTemperature.Cold);
        foreach (ReplicationTable table in this.GetTables())
        {
            table.TargetFilterPrepared = null;
            table.SourceWhereResolved = table.EffectiveSourceWhere;
        }
        // With OnlyWarmTables set, every non-delta table gets cut-off filters; otherwise only
        // tables that need a partial copy do.
        foreach (ReplicationTable table in (this.GetDatabase().OnlyWarmTables ? this.GetTables().Where(DelegateCache.Instance.IsNotDelta) : this.GetTables().Where(DelegateCache.Instance.NeedsPartialCopy)))
        {
            IDatabase database = this.GetDatabaseForTable(table);
            if (table.GetStorageTemperature() == StorageTemperature.Cool)
            {
                table.SourceWhereResolved = table.EffectiveSourceWhere;
            }
            table.SetStorageTemperature(StorageTemperature.Cold);
            // The cut-off column is expanded by the table's own database, so the condition uses
            // that engine's naming.
            string cutOffColumn = (table.CutOffColumnName.HasContent() ? database.Expanded(table.CutOffColumnName) : null);
            if (cutOffColumn.HasContent() && table.CutOffWarmValue.HasContent())
            {
                // Surrounding quotes are stripped before parsing. A date becomes an
                // engine-specific literal; any other value is re-quoted with inner quotes doubled,
                // so A'B becomes 'A''B'.
                string warmValue = table.CutOffWarmValue.Trim('\'');
                if (DateTime.TryParse(warmValue, out var warmDate))
                {
                    warmValue = Meta.Helper.ToSqlDateTimeOracleAware(database.Engine.Type, warmDate);
                }
                else
                {
                    warmValue = "'" + warmValue.Replace("'", "''") + "'";
                }
                // The warm condition keeps rows below the warm cut-off and is combined into the
                // source filter.
                string warmCondition = cutOffColumn + " < " + warmValue;
                table.SourceWhereResolved = Util.Helper.MergeWhereClauses(table.SourceWhereResolved, warmCondition);
            }
            if (cutOffColumn.HasContent() && table.CutOffHotValue.HasContent())
            {
                string hotValue = table.CutOffHotValue.Trim('\'');
                if (DateTime.TryParse(hotValue, out var hotDate))
                {
                    hotValue = Meta.Helper.ToSqlDateTimeOracleAware(database.Engine.Type, hotDate);
                }
                else
                {
                    hotValue = "'" + hotValue.Replace("'", "''") + "'";
                }
                string hotCondition = cutOffColumn + " > " + hotValue;
                // The hot condition is merged onto the source filter, which already carries any
                // warm condition. The result is both the target filter and the new source filter.
                table.TargetFilterPrepared = Util.Helper.MergeWhereClauses(table.SourceWhereResolved, hotCondition);
                table.SourceWhereResolved = table.TargetFilterPrepared;
            }
        }
        // Queued work is awaited before success is returned, so callers see finished filters.
        await this.FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Holds one loader's table set and the settings shared by the export steps run on it.
    /// </summary>
    private sealed class LoadBatch
    {
        public MetadataLoader Loader;

        /// <summary>
        /// When set, every load mode other than BULK_INSERT and UNLOGGED is turned into COPY.
        /// </summary>
        public bool NormalizeLoadModes;

        /// <summary>
        /// Extra expected progress steps. MergeSelfReferences adds two per table that has
        /// self-referencing columns, and the running total is reported for each exported table.
        /// </summary>
        public int Progress;

        public ReplicationTable[] Tables;

        internal bool IsEligibleForLoad(ReplicationTable table)
        {
            // A table qualifies only when data copying is set and either the loader is Cold or the
            // table still has remaining progress counters.
            return table.GetDataCopying() != default && (this.Loader.GetTemperature() == StorageTemperature.Cold || table.GetProgressCounters().GetResult().RecordsProcessed < table.GetProgressCounters().GetResult().RecordsTotal);
        }

        internal async Task ExportTablesAsync(IEnumerable<ReplicationTable> tables, bool useSingleWorker)
        {
            // Single-worker mode is forced when the engine requires it, whatever the caller
            // passed.
            useSingleWorker |= this.Loader.GetEngine().IsSingleWorkerLoadEngine();
            using IEnumerator<ReplicationTable> enumerator = tables.GetEnumerator();
            while (enumerator.MoveNext())
            {
                ReplicationTable table = enumerator.Current;
                // Any failure is logged for that table and the loop moves on, so one bad table
                // does not stop the rest.
                try
                {
                    IDatabase database = this.Loader.GetDatabaseForTable(table);
                    if (database is IExportDatabase exportDatabase && exportDatabase.ShouldExport)
                    {
                        continue;
                    }
                    List<Meta.Model.TableColumn> nonComputedColumns = table.GetNonComputedColumns().ToList();
                    List<Meta.Model.TableColumn> computedColumns = table.GetComputedColumns().ToList();
                    // A computed column with no type or type None makes the whole table be
                    // skipped.
                    if (computedColumns.Any((Meta.Model.TableColumn a) => a?.DataType?.ColumnType == null || a.DataType.ColumnType == ColumnType.Unknown))
                    {
                        this.Loader.LogFailure(table.GetRunId(), $"Table '{table.GetSourceName()}' has unknown column types, skipping table.", null);
                        continue;
                    }
                    // The mode is chosen by the main database from the column types. Normalization
                    // and the hierarchical check below can then override it.
                    table.SetLoadMode(ToLoaderMode(this.Loader.GetDatabase().OptimalLoadMode(table.GetColumnDataTypes())));
                    if (this.NormalizeLoadModes)
                    {
                        LoadMode loadMode = table.GetLoadMode();
                        if (loadMode != LoadMode.BULK_INSERT && loadMode != LoadMode.UNLOGGED)
                        {
                            table.SetLoadMode(LoadMode.COPY);
                        }
                    }
                    // When both the table's database and the main database are hierarchical,
                    // TEMP_TABLE wins over any earlier choice.
                    if (database.IsHierarchical && this.Loader.GetDatabase().IsHierarchical)
                    {
                        table.SetLoadMode(LoadMode.TEMP_TABLE);
                    }
                    List<string> columnSql = table.GetColumnSqlStrings(database).ToList();
                    this.MergeSelfReferences(table, computedColumns, nonComputedColumns, columnSql);
                    this.Loader.messageDispatcher.AddExpectedSteps(this.Progress);
                    this.LoadPartitions(table, nonComputedColumns, computedColumns, table.GetLoadMode(), columnSql.ToArray());
                    // Awaiting here after each table makes tables load one at a time.
                    if (useSingleWorker)
                    {
                        await this.Loader.FinishPendingWorkAsync();
                    }
                }
                catch (Exception value)
                {
                    this.Loader.LogFailure(table.GetRunId(), value.Message + "\r\nSkipping table", null);
                }
            }
        }

        internal void MergeSelfReferences(ReplicationTable table, List<Meta.Model.TableColumn> computedColumns, List<Meta.Model.TableColumn> nonComputedColumns, List<string> columnSql)
        {
            // Runs only for a relational database with deferred self-references enabled, and only
            // for tables that have keys and are not ignored.
            if (!this.Loader.GetDatabase().IsRelational || !this.Loader.replicationOptions.DeferSelfReferences())
            {
                return;
            }
            if (!table.HasSelfReferencingKeys() || table.GetLoadMode() == LoadMode.IGNORE || table.GetSourceComparisonKey().Length == 0)
            {
                return;
            }
            global::ForeignKeyDefinition[] array = table.GetForeignKeys();
            // Collects the source column names of every self-referencing foreign key.
            HashSet<string> names = (from fk in array
                                     where fk.IsSelfReferencing
                                     from sc in fk.SourceColumns
                                     select sc).ToHashSet();
            if (names.Count > 0)
            {
                this.Progress += 2;
                // The loop walks backwards so RemoveAt does not shift indexes that are still to be
                // visited.
                for (int index = computedColumns.Count - 1; index >= 0; index--)
                {
                    Meta.Model.TableColumn column = nonComputedColumns[index];
                    if (!names.Contains(column.Name))
                    {
                        continue;
                    }
                    if (!column.NotNull)
                    {
                        // Nullable self-referencing columns are dropped from all three lists at
                        // the same index, so the lists stay aligned.
                        nonComputedColumns.RemoveAt(index);
                        computedColumns.RemoveAt(index);
                        columnSql.RemoveAt(index);
                        continue;
                    }
                    // For a NOT NULL column, the first foreign key that lists it is used to pair
                    // source and target columns.
                    global::ForeignKeyDefinition relation = array.FirstOrDefault((global::ForeignKeyDefinition x) => x.SourceColumns.Any((sc) => sc == column.Name));
                    if (relation == null)
                    {
                        continue;
                    }
                    for (int keyIndex = 0; keyIndex < relation.SourceColumns.Length; keyIndex++)
                    {
                        Meta.Model.TableColumn sourceColumn = nonComputedColumns.FirstOrDefault((Meta.Model.TableColumn tc) => tc.Name == relation.SourceColumns[keyIndex]);
                        Meta.Model.TableColumn foreignColumn = nonComputedColumns.FirstOrDefault((Meta.Model.TableColumn tc) => tc.Name == relation.TargetColumns[keyIndex]);
                        if (sourceColumn != null && foreignColumn != null)
                        {
                            int index1 = nonComputedColumns.IndexOf(sourceColumn);
                            int index2 = nonComputedColumns.IndexOf(foreignColumn);
                            string a = columnSql[index2];
                            // The source column's SQL is replaced by the target column's SQL, so
                            // the column is loaded with the referenced column's value from the
                            // same row.
                            columnSql[index1] = a;
                        }
                    }
                }
            }
        }

        internal async Task PrepareTablesAsync()
        {
            // Uses the same gate and table filter as MergeSelfReferences, sorted by qualified
            // name.
            if (!this.Loader.GetDatabase().IsRelational || !this.Loader.replicationOptions.DeferSelfReferences())
            {
                return;
            }
            ReplicationTable[] tables = this.Tables
                .Where((ReplicationTable a) => a.HasSelfReferencingKeys() && a.GetLoadMode() != LoadMode.IGNORE && a.GetSourceComparisonKey().Length != 0)
                .OrderBy((ReplicationTable a) => a.GetSourceName())
                .ToArray();
            if (tables.Length == 0)
            {
                return;
            }
            (QualifiedName, IEnumerable<string>)[] tableSources = tables.Select(DelegateCache.Instance.GetNameWithColumns).ToArray();
            foreach (ReplicationTable table in tables)
            {
                IEnumerable<global::ForeignKeyDefinition> loopingKeys = table.GetForeignKeys().Where(DelegateCache.Instance.IsLoopingForeignKey) ?? Array.Empty<global::ForeignKeyDefinition>();
                foreach (ColumnDefinition mapping in table.GetColumnMappings())
                {
                    ColumnBinding binding = new ColumnBinding();
                    binding.Column = mapping;
                    // A mapping becomes nullable when its source column is a key column or is
                    // referenced by a looping foreign key.
                    binding.Column.SetIsNullable(table.GetSourceComparisonKey().Contains(binding.Column.SourceColumn2.Name) || loopingKeys.Any(binding.ReferencesColumn));
                }
            }
            // The comparison, the Copying progress report and the data compare run in this order,
            // all while the relaxed nullability is in place.
            await ReplicationJobs.RunComparisonAsync(this.Loader.metaContext, tables, this.Loader.GetActionContext(), false, this.Loader.defaultComparisonOptions);
            await this.Loader.messageDispatcher.NotifyStageAfterAsync(new ProgressReport(ProgressStage.Copying, ResultTuple.Success, TimeSpan.Zero));
            await this.Loader.CompareDataAsync(tables, this.Loader.defaultComparisonOptions);
            foreach (ReplicationTable table in tables)
            {
                QualifiedNameMatcher matcher = new QualifiedNameMatcher();
                matcher.Table = table;
                (QualifiedName, IEnumerable<string>) source = tableSources.FirstOrDefault(matcher.MatchesTable);
                // Each mapping becomes nullable only if its column name appears in the table's
                // snapshot entry.
                matcher.Table.GetColumnMappings().ForEach((ColumnDefinition a) => a.SetIsNullable(source.Item2.Contains(a.GetColumnName())));
            }
        }

        internal void LoadPartitions(ReplicationTable table, IReadOnlyCollection<Meta.Model.TableColumn> sourceColumns, IReadOnlyCollection<Meta.Model.TableColumn> targetColumns, LoadMode loadMode, string[] columnNames)
        {
            PartitionContext wc = new PartitionContext();
            wc.Context = this;
            wc.Table = table;
            wc.SourceColumns = sourceColumns;
            wc.TargetColumns = targetColumns;
            wc.ColumnNames = columnNames;
            wc.Mode = loadMode;
            wc.Database = this.Loader.GetDatabaseForTable(wc.Table);
            wc.TableModel = wc.Database.FindTable(wc.Table.GetSourceName());
            // Partitioned means more than one partition. Slices exist only when partitioned
            // loading is enabled and the table's partitioning descriptor has a non-default type.
            wc.IsPartitioned = wc.Table.GetPartitionCount() > 1;
            if (this.Loader.replicationOptions.GetPartitionedIngest())
            {
                Meta.Partitioning.IPartitioningDescriptor descriptor = wc.TableModel?.Partitioning?.Descriptor;
                wc.HasSlices = descriptor != null && descriptor.Type != default;
            }
            else
            {
                wc.HasSlices = false;
            }
            if (!wc.IsPartitioned && wc.HasSlices)
            {
                // Each partitioning WHERE expression is expanded into slice keys, and one set of
                // statistics is built for partition 0.
                string[] array = wc.Database.PartitioningWhereExpressions(wc.TableModel.Partitioning.Descriptor).SelectMany((string expr, int i) => wc.GetSliceKeys(expr, i)).ToArray();
                TransferStatistics statistics = wc.BuildSliceParams(0);
                statistics.Slices = array.Length;
                // The row estimate is split evenly across the slices: 1000 rows and 4 keys give
                // 250 per slice.
                statistics.RecordsTotal /= array.Length;
                statistics.LoadMode = wc.Mode;
                for (int i1 = 0; i1 < array.Length; i1++)
                {
                    // Each slice is queued with its own clone, so per-slice changes do not touch
                    // the shared statistics.
                    TransferStatistics sliceStatistics = statistics.Clone();
                    wc.QueueLoad(sliceStatistics, array[i1], i1);
                }
            }
            else
            {
                // Partitions are numbered from 1. Each one reads its own slice keys and splits its
                // row estimate across them; with a partition count of zero nothing is queued.
                for (int i3 = 1; i3 <= wc.Table.GetPartitionCount(); i3++)
                {
                    TransferStatistics statistics = wc.BuildSliceParams(i3);
                    string[] keys = wc.ReadSliceKeys(i3, statistics, null);
                    statistics.Slices = keys.Length;
                    statistics.RecordsTotal /= keys.Length;
                    for (int i2 = 0; i2 < keys.Length; i2++)
                    {
                        TransferStatistics sliceStatistics = statistics.Clone();
                        sliceStatistics.LoadMode = wc.Mode;
                        wc.QueueLoad(sliceStatistics, keys[i2], i2);
                    }
                }
            }
        }
    }
}
