/*
 * Narrows and selects the tables for a replication run, lays out its progress stages, and drives
 * several of its steps. DatabaseScope ensures the catalog's databases first, then settles the
 * planner's table set. ProgressStagePlanner appends stages in execution order to a Stages list
 * that the caller supplies, reading the planner's options, engine and primary database. Script
 * runs, foreign-key creation and delta-copy preparation queue work or processes and wait for the
 * run to go idle before continuing. The small filter classes each hold one captured value so that
 * their methods can be passed as predicates.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using System.Diagnostics;
using Util;
using Util.Extensions;
using TableColumn = Meta.Model.TableColumn;

public sealed partial class ReplicationPlanner
{
    private sealed partial class DatabaseScope
    {
        /// <summary>
        /// Load databases from source and destination
        /// </summary>
        internal async Task LoadDatabasesForSqlFetch()
        {
            // Each database the catalog yields goes through EnsureDatabase, and that finishes
            // before any table lookup below runs.
            await this.Planner.Catalog.GetDatabases().ForEachAsync(this.EnsureDatabase);

            // The capacity is the current count because the filter can only keep or drop tables,
            // never add them.
            var sourceTables = new List<TableReplicationConfig>(capacity: this.Planner.GetTables().Length);

            // Keeps only the configured tables whose catalog lookup by name returns non-null. For
            // example, three configured tables with one missing from the catalog leave two.
            foreach(var table in this.Planner.GetTables())
                if(this.Planner.Catalog.FindTable(table.Name) != null)
                    sourceTables.Add(item: table);

            // With ForceRead set, the filtered list is discarded. The planner keeps its previous
            // table set and none of the fallback selection runs.
            if(this.ForceRead)
                return;

            this.Planner.SetTables(sourceTables.ToArray());

            // User did not select any tables, but some are excluded - so add in others
            if(this.Planner.GetTables().Length == 0)
            {
                // Names from GetTablesSelected() that the catalog resolves are marked selected, and unresolved
                // names are skipped silently. The table set then becomes every catalog table
                // currently marked selected, which can include tables selected earlier.
                if(this.Planner.Plan.HasTablesSelected())
                {
                    foreach(var name in this.Planner.Plan.GetTablesSelected())
                    {
                        var table = this.Planner.Catalog.FindTable(name);

                        if(table != null)
                            table.SetIsSelected(true);
                    }

                    this.Planner.SetTables(this.Planner.Catalog.GetTables().Where(predicate: a => a.GetIsSelected()).ToArray());
                }
                else
                {
                    // Takes every catalog table and runs each one through SelectTableForLoad.
                    this.Planner.SetTables(this.Planner.Catalog.GetTables().ToArray());
                    this.Planner.GetTables().ForEach(DelegateCache.Instance.SelectTableForLoad);
                }
            }
            // User did not explicitly add anything to whitelist - so add everything
            else if(!this.Planner.Plan.HasTablesSelected() && this.Planner.Plan.GetTableSelection() != TableSelection.Selected)
                this.Planner.SetTables(this.Planner.Catalog.GetTables().ToArray());
        }
    }

    /// <summary>
    /// Holds one table so that ContainsColumn can serve as a predicate. A column matches when its
    /// name is among the table's selected column names.
    /// </summary>
    private sealed class ColumnFilter
    {
        public TableReplicationConfig Table;

        internal bool ContainsColumn(TableColumn column)
        {
            return this.Table.GetSelectedColumnNames().Contains(column.Name);
        }
    }

    /// <summary>
    /// Holds one qualified name so that MatchesForeignTable can serve as a predicate. It compares
    /// against the key's referenced table using Equals.
    /// </summary>
    private sealed class ForeignTableFilter
    {
        public QualifiedName TableName;

        internal bool MatchesForeignTable(TableFkInfo foreignKey)
        {
            return foreignKey.ForeignTableName.Equals(this.TableName);
        }
    }

    private sealed class ColumnLookup
    {
        public TableReplicationConfig Table;
        public ReplicationPlanner Owner;

        /// <summary>
        /// Returns the first selected column of Table that NameMatchFilter accepts for the index
        /// column spec, or null when none matches.
        /// </summary>
        internal CustomizedColumn FindColumn(IndexDefinition3.ColumnSpec column)
        {
            var filter = new NameMatchFilter();
            filter.Target = column;

            return this.Table.GetSelectedColumns().FirstOrDefault(filter.MatchesName);
        }
    }

    /// <summary>
    /// Predicate holder that matches foreign keys declared on TableName, comparing with == rather
    /// than Equals.
    /// </summary>
    private sealed class TableNameFilter3
    {
        public QualifiedName TableName;

        internal bool MatchesTableName(TableFkInfo foreignKey)
        {
            return foreignKey.TableName == this.TableName;
        }
    }

    private sealed class ProcessRunner
    {
        public string Script;
        public int ExitCode;

        /// <summary>
        /// Blocks until the started process exits. When Process.Start returns null, no wait happens
        /// and ExitCode keeps its prior value. Start failures throw out to the caller.
        /// </summary>
        internal void RunProcess()
        {
            using(var process = Process.Start(this.Script))
            {
                process?.WaitForExit();

                if(process != null)
                    this.ExitCode = process.ExitCode;
            }
        }
    }

    private sealed class ProgressStagePlanner
    {
        public ReplicationPlanner Owner;
        public List<ProgressStage> Stages;

        /// <summary>
        /// True when the table's database has no entry for it, or its ColumnsFetched is false or
        /// null; the != true comparison covers the null case.
        /// </summary>
        internal bool IsUnfetched(TableReplicationConfig table)
        {
            return this.Owner.GetTableDatabase(table).FindTable(table.Name)?.ColumnsFetched != true;
        }

        internal bool ShouldFetchSchema()
        {
            // Fetching is skipped when both the anonymous and existing-tables options are on.
            // Otherwise it happens unless the operation is FetchDdl and GetTestTarget() is false.
            return (!this.Owner.Options.GetAllowAnonymous() || !this.Owner.Options.GetUseExistingTables()) &&
                   (this.Owner.GetOperation() != ReplicationOperation.FetchDdl || this.Owner.Plan.GetTestTarget());
        }

        /// <summary>
        /// Only appends, so calling it twice duplicates stages. An empty table set
        /// (tablesNotPresent) forces the schema, truncate, copy, index and foreign-key stages as if
        /// some table asked for them.
        /// </summary>
        internal void PlanFullStages()
        {
            if(!this.Owner.Options.NeverCountRecords)
                this.Stages.Add(item: ProgressStage.TableRecordCount);

            var tablesNotPresent = this.Owner.GetTables().Length == 0;

            // Pre-conversion, gather list of databases that need pre-processing
            this.Stages.Add(item: ProgressStage.Mapping);

            this.Stages.Add(item: ProgressStage.Deduplicating);
            this.Stages.Add(item: ProgressStage.ConversionPrepare);

            // Archival engines skip creating schemas and dropping tables but can still get the
            // user-type stage.
            if(this.Owner.GetTables().Any(predicate: DelegateCache.Instance.IsRecreateTable) || tablesNotPresent)
            {
                if(!this.Owner.GetEngine().IsArchival())
                {
                    if(this.Owner.GetEngine().SupportsSchemas)
                        this.Stages.Add(item: ProgressStage.CreatingSchemas);

                    this.Stages.Add(item: ProgressStage.DroppingTables);
                }

                if(this.Owner.Options.GetCopyUserTypes() && this.Owner.GetPrimaryDatabase().SupportsUserDataTypes)
                    this.Stages.Add(item: ProgressStage.CreatingUserDataTypes);
            }

            // Always add this step so that progress can be reported during copy
            this.Stages.Add(item: ProgressStage.CreatingTables);

            var database = this.Owner.GetPrimaryDatabase();

            // Truncation applies only to relational databases that create tables, and only when
            // some table skips DDL or the table set is empty.
            if(database is { SupportsTableCreation: true, IsRelational: true } &&
               (this.Owner.GetTables().Any(predicate: a => a.TableCreation == TableCreation.ExpectExisting) || tablesNotPresent)
              )
                this.Stages.Add(item: ProgressStage.TruncatingTables);

            // && binds tighter than ||, so external blob storage alone enables cleanup when not
            // anonymous, while ordinary storage also needs engine support. For example, with
            // CanCleanupStorage false, UsesStorage true and no external blob, no cleanup stages
            // are added.
            var shouldCleanupStorage = !this.Owner.Options.GetAllowAnonymous() &&
                                       (this.Owner.GetEngine().CanCleanupStorage && this.Owner.GetPrimaryDatabase().Info.UsesStorage || this.Owner.GetPrimaryDatabase().Info.UsesStorageExternalBlob);

            if(shouldCleanupStorage)
                // Cleanup storage to make room
                this.Stages.Add(item: ProgressStage.StorageCleanupBeforeLoad);

            if(this.Owner.GetTables().Any(predicate: DelegateCache.Instance.HasDataCopyMode) || tablesNotPresent)
            {
                if(this.Owner.GetTables().Any(predicate: DelegateCache.Instance.IsDeltaCopy))
                    this.Stages.Add(item: ProgressStage.DeltaCopyPreparation);

                // A hot pass runs only outside warm-only databases, when some table has a hot
                // value. A warm pass runs for warm-only databases, or when any table has either
                // value. Warm-only databases also get no final unfiltered pass.
                if(this.Owner.GetPrimaryDatabase().OnlyWarmTables || this.Owner.GetTables().Any(predicate: DelegateCache.Instance.HasSourceFilter))
                {
                    if(!this.Owner.GetPrimaryDatabase().OnlyWarmTables && this.Owner.GetTables().Any(predicate: a => a.CutOffHotValue.HasContent()))
                        this.AddCutOffStages(ProgressStage.CutOffHot);

                    if(this.Owner.GetPrimaryDatabase().OnlyWarmTables || this.Owner.GetTables().Any(predicate: a => a.CutOffWarmValue.HasContent() || a.CutOffHotValue.HasContent()))
                        this.AddCutOffStages(ProgressStage.CutOffWarm);
                }

                // Always process anything left that is not hot or warm
                if(!this.Owner.GetPrimaryDatabase().OnlyWarmTables) this.AddCutOffStages(null);
            }

            // Uses the same flag as the before-load cleanup, so both stages appear or neither
            // does.
            if(shouldCleanupStorage)
                // Cleanup storage to remove data
                this.Stages.Add(item: ProgressStage.StorageCleanupAfterLoad);

            if (this.Owner.GetPrimaryDatabase().SupportsIndexes && (this.Owner.GetTables().Any(predicate: DelegateCache.Instance.ShouldCreateIndexes) || tablesNotPresent)) //Always perform indexing if a new database is created!
                this.Stages.Add(item: ProgressStage.CreatingIndexes);

            if(this.Owner.GetEngine().Type.IsMySqlEngine())
                this.Stages.Add(item: ProgressStage.DropMySqlTempIndexes);

            if(this.Owner.NeedsRowLimit())
                this.Stages.Add(item: ProgressStage.CreatingSequences);

            if(this.Owner.GetPrimaryDatabase().SupportsForeignKeys)
                if(this.Owner.GetTables().Any(predicate: DelegateCache.Instance.ShouldCreateForeignKeys) || tablesNotPresent)
                    this.Stages.Add(item: ProgressStage.CreatingForeignKeys);

            // ConversionCleanup is always the last stage of a full plan.
            this.Stages.Add(item: ProgressStage.ConversionCleanup);
        }

        internal void AddCutOffStages(ProgressStage? stage)
        {
            // The marker stage is added even when existing tables are used. Otherwise export and
            // import follow. For example, with a null stage, no exportable database and a
            // non-warehouse engine, only ImportData is added.
            if(stage.HasValue)
                this.Stages.Add(item: stage.Value);

            if(this.Owner.Options.GetUseExistingTables())
                return;

            if(this.Owner.GetDatabases().Any(predicate: DelegateCache.Instance.IsExportable))
                this.Stages.Add(item: ProgressStage.ExportData);

            // Bulk import is chosen only for data-warehouse engines that cannot use single
            // inserts.
            this.Stages.Add(item: this.Owner.GetEngine().IsDataWarehouse && !this.Owner.CanUseSingleInserts() ? ProgressStage.TransferData : ProgressStage.Copying);
        }

        internal void PlanCompareStages()
        {
            if(!this.Owner.Options.NeverCountRecords)
                this.Stages.Add(item: ProgressStage.TableRecordCount);

            // Pre-conversion, gather list of databases that need pre-processing
            this.Stages.Add(item: ProgressStage.Mapping);

            //Always perform hot-part here, only part
            this.Stages.Add(item: ProgressStage.CutOffHot);

            this.Stages.Add(item: ProgressStage.CompareData);
        }

        internal void PlanValidationStages()
        {
            // Both validation stages are added together or not at all, and only when a comparison
            // method is set and neither the existing-tables nor the anonymous option is on.
            if(this.Owner.Options.GetDataValidation() != DataValidation.None)
                if(this.Owner.Options is { } options && !options.GetUseExistingTables() && !options.GetAllowAnonymous())
                {
                    this.Stages.Add(item: ProgressStage.DataValidationFetch);
                    this.Stages.Add(item: ProgressStage.DataValidationCompare);
                }
        }
    }

    /// <summary>
    /// A null or blank script counts as success without starting anything. A nonzero exit code or
    /// an exception becomes a failure whose localized message includes the script. The cancelled
    /// flag only masks the returned result, since the alert depends on the cancellation token
    /// instead.
    /// </summary>
    private async Task<ResultTuple> RunScriptAsync(string script, bool cancelled)
    {
        var runner = new ProcessRunner { Script = script };

        if(runner.Script.IsNullOrWhiteSpace())
            return ResultTuple.Success;

        ResultTuple result;

        try
        {
            // The reset makes a run where Process.Start returns null count as success.
            runner.ExitCode = 0;

            // Runs on the thread pool so that waiting for the process does not block the caller.
            await Task.Run(runner.RunProcess);

            result = runner.ExitCode != 0
                ? ResultTuple.Failure($"{StringResources.GetString(-1029294758)}{StringResources.GetString(-1029294722)}{runner.Script}{StringResources.GetString(-1029294698)}{runner.ExitCode}{StringResources.GetString(-1029266750)}",
                    StringResources.GetString(-1029294710))
                : ResultTuple.Success;
        }
        catch(Exception ex)
        {
            result = ResultTuple.Failure($"{StringResources.GetString(-1029294758)}{StringResources.GetString(-1029294666)}{runner.Script}{StringResources.GetString(-1029294688)}{Environment.NewLine}{ex.Message}{StringResources.GetString(-1029243285)}",
                StringResources.GetString(-1029294710));
        }

        if(result.Failed && !this.GetCancellationToken().IsCancellationRequested)
        {
            var alert = new AlertMessage();
            alert.SetRunNumber(this.GetRunNumber());
            alert.Message = result.ErrorMessage;

            this.Notifier.OnWarningRaised(alert);
        }

        return cancelled ? ResultTuple.Success : result;
    }

    private async Task ProcessTablesAsync(List<(TableReplicationConfig, ColumnMapping)> foreignKeys)
    {
        // These engines create foreign keys one at a time, waiting for idle after every item that
        // was actually created.
        if(this.GetEngine().IsSingleWorkerMetaEngine() || this.GetEngine().Type.IsMySqlEngine())
        {
            foreach(var foreignKey in foreignKeys)
            {
                if(this.CreateForeignKeyItem(foreignKey) != null)
                    await this.WaitForIdleAsync();
            }

            return;
        }

        // Items within a dependency level are queued together, and each level waits for idle
        // before the next starts. Items that HasCascadingForeignKey accepts force an immediate
        // wait.
        foreach(var level in GroupForeignKeysByDependencyLevel(foreignKeys))
        {
            foreach(var foreignKey in level)
            {
                var item = this.CreateForeignKeyItem(foreignKey);

                if(item != null && this.HasCascadingForeignKey(item))
                    await this.WaitForIdleAsync();
            }

            await this.WaitForIdleAsync();
        }
    }

    /// <summary>
    /// Create work items for delta copies
    /// </summary>
    private async Task<ResultTuple> CreateCopyWorkItems()
    {
        // Only delta tables reusing an existing target, with a comparison key whose columns are
        // all numeric, become preparation items.
        var confirmedTables = new List<TableReplicationConfig>();

        // Quickly prepare tables for delta copy
        var deltaTables = this.GetTables()
            .Where(predicate: a => a.DataCopying == DataCopying.Delta && a.Status.TableStatus() == TableCreationStatus.UsedExisting && a.GetComparisonKey().Length != 0)
            .ToArray();
        // Except is deferred, but it runs over the array captured here, so non-delta tables pass
        // through unchanged.
        var otherTables = this.GetTables().Except(second: deltaTables);

        foreach(var table in deltaTables)
        {
            var primaryKeys = new List<string>();
            var targetPrimaryKeys = new List<string>();

            foreach(var primaryKey in table.GetComparisonKey())
            {
                var column = table.FindColumnByName(primaryKey) ?? table.FindColumnByTargetName(primaryKey);

                if(column.OriginalColumn.DataType.ColumnType.IsNumber())
                {
                    primaryKeys.Add(item: column.Name);
                    targetPrimaryKeys.Add(item: column.TargetName);
                }
                else
                {
                    // One non-numeric column rejects the whole key. For a key (Id int, Code text),
                    // Id is added, then Code clears both lists and the table is reported.
                    primaryKeys.Clear();
                    targetPrimaryKeys.Clear();

                    break;
                }
            }

            if(primaryKeys.Count <= 0)
            {
                // A rejected table never reaches confirmedTables, so it drops out of the table set
                // assigned after the loop.
                this.ReportMessage(table.GetRetryCount(), $"Delta Copy: Table is only supported when all primary keys are numeric: {table.Name}");

                continue;
            }

            DeltaCopyInfo source = new();
            source.SetSourceName(table.Name);
            source.SetTargetName(table.TargetName);
            source.SetSourceKeys(primaryKeys.ToArray());
            source.SetTargetKeys(targetPrimaryKeys.ToArray());
            source.TargetWhereClause = table.MergedTargetWhere;

            WorkItem2 item = new() { Type = WorkItemType.DeltaCopyPreparation, Context = this.GetStorage() };

            // The item's target id is taken from the table's GetRetryCount value.
            item.SetTargetId(table.GetRetryCount());
            item.SetDeltaCopy(source);

            confirmedTables.Add(item: table);

            this.EnqueueSourceTarget(item);
        }

        // Union removes duplicates and puts the untouched tables before the confirmed delta
        // tables.
        this.SetTables(otherTables.Union(second: confirmedTables).ToArray());

        // Waits until the queued preparation items have been processed. The method always reports
        // success, since rejections are only reported as messages.
        await this.WaitForIdleAsync();

        return ResultTuple.Success;
    }

    private async Task DisconnectAsync()
    {
        try
        {
            // Disconnecting becomes the current stage, then runs through the normal stage
            // pipeline. Any exception is swallowed, so this method always completes normally.
            this.SetStage(ProgressStage.Disconnecting);

            await this.ExecuteStagesAsync();

            var result = await this.ExecuteCurrentStage();

            await this.OnStageCompletedAsync(result);
        }
        catch
        {
        }
    }
}
