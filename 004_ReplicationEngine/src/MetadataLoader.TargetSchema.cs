/*
 * Builds the target schema for a database conversion, then runs the conversion stages one after
 * another. Small filter classes each hold one captured value and serve as predicates in table,
 * index and foreign-key lookups. ReplicationSession checks or creates each target table, then
 * rebuilds its indexes and foreign keys from the source model, dropping any that the target cannot
 * hold. SyncForeignKeysAsync gathers foreign keys and applies them, unless file streaming or a
 * document engine rules them out. RunPipelineAsync stops on cancellation or failure and always
 * awaits FinishAsync.
 */
using System.Collections.Immutable;
using Meta;
using Meta.Model;
using Util;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    private sealed partial class ForeignKeyContext
    {
        internal async Task RegisterTableAsync(ReplicationTable table, int mode)
        {
            // Tables that CanCreateTable rejects for this mode are not registered at all.
            if (!CanCreateTable(table, mode)) return;

            RegisterCreateTable(table, mode);
            // On a single-worker engine the pending work is flushed after every registration, so
            // each table's work finishes before the next table is registered.
            if (Owner.GetEngine().IsSingleWorkerMetaEngine())
                await Owner.FinishPendingWorkAsync();
        }
    }

    /// <summary>
    /// Predicate holder: the table to match is set before MatchesKey is used as a delegate over the
    /// tuple entries.
    /// </summary>
    private sealed class TableMatchFilter
    {
        public ReplicationTable table;

        internal bool MatchesKey((ReplicationTable, Meta.QualifiedName, bool, ReplicationEngine.TableCreationStatus, ReplicationEngine.Options.TableCreation, ImmutableArray<ColumnDefinition>) entry)
        {
            // Only the first tuple element takes part in the match; the other five fields are
            // ignored.
            return entry.Item1.GetSourceName() == table.GetSourceName();
        }
    }

    private sealed class TargetFilter
    {
        public WorkItemState sourceTable;

        internal bool MatchesTable(ReplicationTable table)
        {
            // Uses EqualsSimple against the work item's qualified name rather than the == operator
            // used by the other filters.
            return table.GetSourceName().EqualsSimple(sourceTable.GetQualifiedName());
        }
    }

    private sealed class ForeignTableNameFilter
    {
        public Meta.QualifiedName tableName;

        internal bool MatchesTableName(Meta.TableFkInfo info)
        {
            return info.TableName == tableName;
        }
    }

    private sealed class ConstraintFilter
    {
        public Meta.Model.Constraint constraint;

        internal bool MatchesForeignTable(ReplicationTable table)
        {
            // The referenced table names carry a database alias while the constraint's foreign
            // table name does not, so the alias is stripped before comparing.
            return table.GetSourceName().WithoutDatabaseAlias() == constraint.ForeignTableName;
        }
    }

    private async Task<ResultTuple> SyncForeignKeysAsync()
    {
        // File streaming rules out foreign keys on every engine but SQLite; for example, a
        // file-streaming SQLite target is not skipped here and goes on to the next check.
        bool skip = GetDatabase().UsesFileStreaming && GetEngine().Type != Meta.EngineType.SQLite;
        if (!skip)
        {
            var engineType = GetEngine().Type;
            // Document engines (MongoDB, CosmosDB) never receive foreign keys.
            skip = engineType == Meta.EngineType.MongoDB || engineType == Meta.EngineType.CosmosDB;
        }

        if (skip)
            return ResultTuple.Success;

        var foreignKeys = CollectForeignKeys();
        // The collected count is passed to the dispatcher before any key is processed.
        messageDispatcher.IncreaseMaximum(foreignKeys.Count);

        // Archival engines take a separate processing path instead of applying the keys directly.
        if (GetEngine().IsArchival())
            await ProcessForeignKeysAsync(foreignKeys);
        else
            await ApplyForeignKeysAsync(foreignKeys);

        return ResultTuple.Success;
    }

    private sealed class ReplicationSession
    {
        /// <summary>
        /// All tables of the run; AssignTables passes this whole array so each table can resolve
        /// foreign keys that point at the others.
        /// </summary>
        public ReplicationTable[] tables;
        public Meta.Interfaces.IDatabase database;
        public MetadataLoader parent;
        public ExecutionOptions tableOptions;

        /// <summary>
        /// Resolves foreign keys against the shared tables array and changes only the table passed
        /// in.
        /// </summary>
        internal void AssignTables(ReplicationTable q)
        {
            q.ResolveForeignKeys(tables);
        }

        internal void EnsureTableExists(ReplicationTable q)
        {
            try
            {
                // A missing target table in ExpectExisting mode only records a
                // FailedFindingExisting status; execution goes on to the replication step below.
                if (database.FindTableExisting(q.GetTargetName(), q.GetSourceName().Parent) is null && q.GetTableCreation() == ReplicationEngine.Options.TableCreation.ExpectExisting)
                {
                    q.GetProgressCounters().SetStatus(ReplicationEngine.TableCreationStatus.FailedFindingExisting);
                }

                // Missing source tables are always logged here, whatever the logging options say.
                var (sourceDb, _) = GetTableAndDatabase(q, ResourceStrings.GetString(-1948794962), true);

                // The database comes from GetDatabaseForTable whether or not the table was found,
                // so this test does not depend on the table lookup.
                if (sourceDb is not null)
                {
                    q.ReplicateTable(parent.metaContext.GetProjectType(), parent.replicationOptions, sourceDb, database, tableOptions);
                }
            }
            catch (Exception exception)
            {
                // Failures are logged per table and not rethrown, so one table's failure does not
                // stop the rest.
                parent.LogFailure(q.GetRunId(), ResourceStrings.GetString(-1948794962), exception);
            }
        }

        internal void IndexTable(ReplicationTable q)
        {
            try
            {
                // Whether a missing table is logged depends on the iyd() option; a missing table
                // means no indexes are built.
                var (_, t) = GetTableAndDatabase(q, ResourceStrings.GetString(-1948795045), parent.metaContext.GetOptions().GetIndexesEnabled());

                if (t is null)
                    return;

                ApplyTableIndexes(q, t);
            }
            catch (Exception exception)
            {
                parent.LogFailure(q.GetRunId(), ResourceStrings.GetString(-1948795045), exception);
            }
        }

        internal void ApplyTableIndexes(ReplicationTable q, Meta.Model.Table table)
        {
            // Existing indexes are cleared first, so calling this again rebuilds rather than
            // duplicates them.
            q.ClearIndexes();
            bool flag = parent.GetEngineType().IsSynapseEngine();
            // A clustered columnstore is added only when q.GetTableIndexing() asks for it, the source has none
            // of its own and the target is not Synapse.
            bool columnStoreClusteredIndex = q.GetTableIndexing() == ReplicationEngine.Options.TableIndexing.ClusteredColumnstoreIndex
                                    && table.Indexes.All((Meta.Model.Index @if) => @if.SubType != Meta.Model.IndexSubType.ClusteredColumnStore)
                                    && !flag;

            // The synthetic columnstore index is added before any source index, so it comes first
            // in the table's index list.
            if (columnStoreClusteredIndex)
                AddClusteredColumnstore(q);
            foreach (Meta.Model.Index item in table.IndexesSortedByImportance)
            {
                try
                {
                    // With a clustered columnstore in place, primary and clustered source indexes
                    // are demoted to plain ColumnStore; this changes the source model's Index
                    // objects themselves.
                    if (columnStoreClusteredIndex)
                    {
                        if (item.Type.IsPrimary())
                        {
                            item.SubType = Meta.Model.IndexSubType.ColumnStore;
                        }
                        if (item.SubType.IsClustered())
                        {
                            item.SubType = Meta.Model.IndexSubType.ColumnStore;
                        }
                    }
                    // Only tables that this run creates, on non-Synapse targets, have their
                    // primary keys checked for nullable columns.
                    if (item.IsPrimary && q.GetTableCreation() == ReplicationEngine.Options.TableCreation.Recreate && !flag)
                    {
                        var columnNames = item.ColumnNames;
                        foreach (string col in columnNames)
                        {

                            var target = q.FindColumnMapping(col);
                            // A key column with no mapping is only logged and skipped; BuildIndex
                            // later decides whether the index survives.
                            if (target == null)
                            {
                                Util.Helper.DebugLog(ResourceStrings.GetString(-1948795045), $"{ResourceStrings.GetString(-1948795072)}{col}{ResourceStrings.GetString(-1948795017)}{q.GetSourceName()}{ResourceStrings.GetString(-1948805368)}");
                                continue;
                            }
                            // Example: a primary key on (Id, Code) with Code nullable, on a target
                            // without nullable key support, becomes a NonClusteredOrConstraint of
                            // subtype Unique, logged once for each nullable column.
                            if (!database.SupportsNullablePrimaryKey && !target.GetNotNull())
                            {
                                item.Type = Meta.Model.IndexType.Unique;
                                item.SubType = Meta.Model.IndexSubType.NonClustered;
                                parent.LogInfo(q.GetRunId(), $"{ResourceStrings.GetString(-1948795045)}{ResourceStrings.GetString(-1948795120)}{item.Name}{ResourceStrings.GetString(-1948795075)}{q.GetSourceName()}{ResourceStrings.GetString(-1948795096)}");

                            }


                        }

                    }
                    // A null result means BuildIndex has already dropped the index, logging the
                    // reason where it had one.
                    IndexDefinition result = BuildIndex(q, item);
                    if (result is null)
                        continue;

                    // Vertica targets get no primary-and-unique indexes.
                    if (parent.GetEngine().Type.IsVerticaEngine() && result.Type.IsPrimaryAndUnique())
                        continue;

                    q.AddIndex(result);
                }
                catch (Exception exception)
                {
                    // Each index has its own try block, so one bad index is logged by name and the
                    // rest are still built.
                    parent.LogFailure(q.GetRunId(), ResourceStrings.GetString(-1948795765) + item.Name, exception);
                }
            }
        }

        internal void AddClusteredColumnstore(ReplicationTable q)
        {
            // The index is given no column names, so BuildIndex sees zero columns; its
            // ClusteredColumnStore subtype is what lets it pass the empty-column check.
            var ccsindex = new Meta.Model.Index(ResourceStrings.GetString(-1948795727) + q.GetSourceName().ToIdentifierString(), q.GetSourceName(), Meta.Model.IndexType.Index) { SubType = Meta.Model.IndexSubType.ClusteredColumnStore };
            var result = BuildIndex(q, ccsindex);
            if (result is not null)
                q.AddIndex(result);
        }

        /// <summary>
        /// Convert the specified index to the target 
        /// </summary>
        /// <param name="q">the owning table</param>
        /// <param name="sourceIndex">Index to convert</param>
        /// <returns>Returns the index converted for the connected target database. </returns>
        internal IndexDefinition? BuildIndex(ReplicationTable q, Meta.Model.Index sourceIndex)
        {
            // The context carries the table and index so its methods can serve as delegates for
            // column lookup, filtering and sort-key building.
            var context = new IndexBuildContext { Owner = this, Table = q, Index = sourceIndex };
            var targetColumns = sourceIndex.ColumnNames.Select(context.FindIndexColumn).ToArray();

            // If any source column has no target column, the whole index is dropped; an empty
            // column list passes this check, because Any on an empty array is false.
            if (targetColumns.Any(DelegateCache.Instance.IsNullColumnItem))
            {
                parent.LogInfo(q.GetRunId(), $"{ResourceStrings.GetString(-1948795045)}{ResourceStrings.GetString(-1948795740)}{sourceIndex.Name}{ResourceStrings.GetString(-1948795075)}{q.GetSourceName()}{ResourceStrings.GetString(-1948795828)}{Util.Helper.CommaSeparatedArray(sourceIndex.ColumnNames)}{ResourceStrings.GetString(-1948805368)}");
                return null;
            }
            // A fresh column made for the target engine is placed on the context before the
            // indexable filter runs.
            context.Column = MetaAdapter.Creator.NewColumn(parent.GetEngine(), ResourceStrings.GetString(-1948799972));
            var targetIncludeColumnsToConvert = targetColumns.Where(context.IsIndexable).ToArray();

            context.ColumnSortKeys = new List<IndexDefinition.IndexColumnSpec>();
            context.NameSortKeys = new List<IndexDefinition.IndexColumnSpec>();

            // AddSortKeys fills both sort-key lists for each indexable column, keeping the source
            // column order.
            ReadOnlySpanExtensions.ForEach<ColumnDefinition>(targetIncludeColumnsToConvert, context.AddSortKeys);

            // A primary or unique index on only part of its columns would enforce a stricter rule
            // than the source, so such an index is dropped rather than narrowed. Example: a unique
            // index on (A, B) with B not indexable is dropped, while a plain index on (A, B) is
            // kept with A only.
            if (sourceIndex.Type.IsPrimaryOrUnique() && targetIncludeColumnsToConvert.Length < targetColumns.Length)
            {
                string indexType = sourceIndex.Type.IsPrimary() ? ResourceStrings.GetString(-1948795879) : ResourceStrings.GetString(-1948795804);
                // Each non-indexable column is named once in the message, even if it appears more
                // than once.
                var convertedList = string.Join(ResourceStrings.GetString(-1948807396), targetColumns.Where(context.IsNotIndexable).Select(DelegateCache.Instance.GetColumnInfoText).Distinct());
                if (parent.metaContext.GetOptions().GetIndexesEnabled())
                    parent.LogInfo(q.GetRunId(), $"{ResourceStrings.GetString(-1948795045)}{ResourceStrings.GetString(-1948795889)}{indexType}{ResourceStrings.GetString(-1948795847)}{sourceIndex.Name}{ResourceStrings.GetString(-1948795075)}{q.GetSourceName()}{ResourceStrings.GetString(-1948796590)}{convertedList.Capitalize()}{ResourceStrings.GetString(-1948795863)}");
                return null;
            }
            // Nonclustered columnstore indexes are skipped on SQLAzureFabric when the server's
            // major version is below 10.
            bool nonClusteredColumnstoreOverClusteredIndex = sourceIndex.SubType == Meta.Model.IndexSubType.NonClusteredColumnStore
                        && parent.GetEngine().Type == Meta.EngineType.SqlAzure
                        && database.ParentServer.MajorVersion < 10;
            if (nonClusteredColumnstoreOverClusteredIndex)
            {
                parent.LogInfo(q.GetRunId(), $"{ResourceStrings.GetString(-1948795045)}{ResourceStrings.GetString(-1948795405)}{sourceIndex.Name}{ResourceStrings.GetString(-1948795075)}{q.GetSourceName()}{ResourceStrings.GetString(-1948795501)}{database.ParentServer.Version}{ResourceStrings.GetString(-1948795486)}");
                return null;
            }
            bool noColumnsConverted = targetIncludeColumnsToConvert.Length == 0;
            // With no usable columns the index is dropped, unless it is a ClusteredColumnStore or
            // PrimaryXml index, which are built with empty column lists.
            if (noColumnsConverted && sourceIndex.SubType != Meta.Model.IndexSubType.ClusteredColumnStore && sourceIndex.SubType != Meta.Model.IndexSubType.Xml)
            {
                return null;
            }
            return new IndexDefinition(sourceIndex.Name, sourceIndex.Type, sourceIndex.SubType)
            {
                TargetName = parent.GetDatabase().Sanitized(sourceIndex.Name),
                CustomizedColumns = context.NameSortKeys.ToArray(),
                CustomizedTargetColumns = context.ColumnSortKeys.ToArray(),
                Ordered = sourceIndex.Ordered
            };
        }

        internal void ApplyConstraints(ReplicationTable q)
        {
            try
            {
                // The iyf() option controls whether a missing table is logged; a missing table
                // means no foreign keys are built.
                var (_, t) = GetTableAndDatabase(q, ResourceStrings.GetString(-1948795539), parent.metaContext.GetOptions().GetForeignKeysEnabled());

                if (t is null)
                    return;

                ApplyConstraintsTo(q, t);
            }
            catch (Exception exception)
            {
                parent.LogFailure(q.GetRunId(), ResourceStrings.GetString(-1948795539), exception);
            }
        }

        internal void ApplyConstraintsTo(ReplicationTable q, Meta.Model.Table table)
        {
            // Existing foreign keys are cleared first, so this call rebuilds them rather than
            // adding to them.
            q.ClearForeignKeys();
            // Candidate referenced tables come only from the same database alias as this table.
            ReplicationTable[] referencedList = parent.metaContext.GetTablesByAlias(q.GetSourceName().DatabaseAlias);
            // Only enabled, trusted foreign key constraints are carried over; disabled or
            // untrusted ones are skipped without a log entry.
            foreach (Meta.Model.Constraint item in table.Constraints.Where(by => by.Type == Meta.Model.ConstraintType.ForeignKey && !by.Disabled && by.Trusted))
            {
                var filter = new ConstraintFilter { constraint = item };
                try
                {
                    // If no referenced table matches, foreignTable is null and BuildForeignKey
                    // returns null, so the key is skipped quietly.
                    var foreignTable = referencedList.FirstOrDefault(filter.MatchesForeignTable);
                    var foreignKey = BuildForeignKey(item, q, foreignTable);
                    if (foreignKey is null)
                        continue;

                    q.AddForeignKey(foreignKey);
                }
                catch (Exception exception)
                {
                    // Failures are logged by constraint name, and the loop goes on with the next
                    // constraint.
                    parent.LogFailure(q.GetRunId(), $"{ResourceStrings.GetString(-1948795539)}{ResourceStrings.GetString(-1948795632)}{item.Name}{ResourceStrings.GetString(-1948808330)}", exception);
                }
            }
        }

        internal global::ForeignKeyDefinition? BuildForeignKey(Meta.Model.Constraint fkConstraint, ReplicationTable sourceTable, ReplicationTable targetForeignTable)
        {
            var context = new ForeignKeyBuildContext { Table = sourceTable, OtherTable = targetForeignTable };
            // A key is built only when both tables are present and the referenced table passes
            // IsSelected().
            if (sourceTable is null || targetForeignTable is null || !targetForeignTable.IsSelected())
                return null;

            // The constraint name takes the parent from the source table's GetTargetName() name, then is
            // sanitized, cased per the options, and parsed with the target's name-comparison mode,
            // in that order.
            var targetName = fkConstraint.Name.WithParent(sourceTable.GetTargetName()?.Parent);
            targetName = parent.GetDatabase().Sanitized(targetName);
            targetName = parent.GetDatabase().ApplyCasing(targetName, parent.replicationOptions.GetCasingMode());
            targetName = Meta.QualifiedName.ParsedCaseSensitivity(targetName, parent.GetDatabase().NameComparisonMode);
            var sourceColumns = fkConstraint.Columns.Select(context.FindColumn).ToArray();
            var sourceForeignColumns = fkConstraint.ForeignColumns.Select(context.FindOtherColumn).ToArray();

            // Any unmapped column on either side drops the whole key, so no key is ever built with
            // fewer columns than the constraint has.
            if (sourceColumns.Any(DelegateCache.Instance.IsNullColumnItem))
                return null;

            if (sourceForeignColumns.Any(DelegateCache.Instance.IsNullColumnItem))
                return null;

            // The foreign table name is given the source table's database alias so it matches the
            // aliased names used elsewhere.
            var sourceForeignTableName = fkConstraint.ForeignTableName.WithDatabaseAlias(sourceTable.GetSourceName().DatabaseAlias);
            var foreignKeyTarget = new global::ForeignKeyDefinition(fkConstraint.Name)
            {
                TargetName = targetName,
                ForeignTableName = sourceForeignTableName,
                TargetForeignTableName = targetForeignTable.GetTargetName(),
                SourceColumns = sourceColumns.Select(DelegateCache.Instance.GetColumnNameText).ToArray(),
                SourceForeignColumns = sourceForeignColumns.Select(DelegateCache.Instance.GetColumnNameText).ToArray(),
                TargetColumns = sourceColumns.Select(e => e.GetDataType()).ToArray(),
                TargetForeignColumns = sourceForeignColumns.Select(DelegateCache.Instance.GetColumnInfoText).ToArray(),
                TargetForeignKeyUpdateAction = fkConstraint.UpdateAction,
                TargetForeignKeyDeleteAction = fkConstraint.DeleteAction,
                IsSelfReferencing = fkConstraint.IsSelfReferencing()
            };

            return foreignKeyTarget;
        }

        internal (Meta.Interfaces.IDatabase, Meta.Model.Table) GetTableAndDatabase(ReplicationTable q, string operation, bool logMissing)
        {
            // The database is returned even when the table is not found, so callers must check the
            // table before using it.
            Meta.Interfaces.IDatabase db = parent.GetDatabaseForTable(q);
            Meta.Model.Table table = db.FindTable(q.GetSourceName());
            if (table is null && logMissing)
            {
                // The failure entry has no exception, and the operation text is placed at the
                // front of the message.
                parent.LogFailure(q.GetRunId(), $"{operation}{ResourceStrings.GetString(-1948795639)}{q.GetSourceName()}{ResourceStrings.GetString(-1948795613)}", null);
            }
            return (db, table);
        }
    }

    private async Task<ResultTuple> RunPipelineAsync()
    {
        ResultTuple result = ResultTuple.Success;
        // The stage is reset before the first stage, so an early failure reports Unknown rather
        // than a stage left over from a previous run.
        SetCurrentStage(ReplicationEngine.ProgressStage.Unknown);
        try
        {
            try
            {
                var results = await messageDispatcher.GetStagesAsync(BuildProgressStages);

                for (int i = 0; i < results.Length; i++)
                {
                    ReplicationEngine.ProgressStage stage = results[i];
                    // Cancellation and failure are checked before each stage, so nothing runs
                    // after the stage that failed or was cancelled.
                    if (GetCancellationToken().IsCancellationRequested || result.Failed) break;

                    SetCurrentStage(stage);
                    // BeginStageAsync is awaited before every stage, and the stage itself is run
                    // on the thread pool through Task.Run.
                    await BeginStageAsync();
                    result = await Task.Run(RunCurrentStageAsync);
                    await OnStageCompletedAsync(result);

                    // Only a true failure, not a cancellation, records the failing stage as the
                    // previous stage.
                    if (result.Failed && !result.Cancelled)
                        SetPreviousStage(stage);
                }
            }
            catch (OperationCanceledException)
            {
                result = ResultTuple.Canceled;
            }
            catch (Exception exception)
            {
                // An exception raised after cancellation was requested counts as a cancellation,
                // and no telemetry or error record is sent.
                if (GetCancellationToken().IsCancellationRequested)
                {
                    result = ResultTuple.Canceled;
                }
                else
                {
                    // The service app sends only the stack trace string; other apps send the whole
                    // exception.
                    if (Util.Helper.AppName == Util.AppName.Service)
                        Util.Telemetry.TelemetrySvc.Send(new Util.Telemetry.Events.RunErrorEvent(exception.StackTrace, null, Array.Empty<(string, string)>()));
                    else
                        Util.Telemetry.TelemetrySvc.Send(new Util.Telemetry.Events.RunErrorEvent(exception, null, Array.Empty<(string, string)>()));

                    result = ResultTuple.Failure(exception.Message, ResourceStrings.GetString(-1948798770));
                    string message = Util.Helper.StackedExceptionDetails(exception);
                    ReplicationRecord record = new ReplicationRecord();
                    // The current stage's numeric value is stored through SetMaxRows on the error
                    // record.
                    record.SetMaxRows((int)GetCurrentStage());
                    record.Name = exception.Message;
                    record.SetDescription(message);
                    messageDispatcher.ForwardGkEvent(record);
                }
            }
        }
        finally
        {
            // Any cancellation, whether from the token or the result, overrides the result to
            // Canceled, even after a failure.
            if (GetCancellationToken().IsCancellationRequested || result.Cancelled)
            {
                Util.Helper.DebugLog(ResourceStrings.GetString(-1948798723));
                result = ResultTuple.Canceled;
            }

            // FinishAsync is awaited on every path, including cancellation and unhandled errors.
            await FinishAsync();
        }

        return result;
    }

    /// <summary>
    /// Used as a pair: TargetsForeignTable picks the keys that point at the old table, and
    /// RedirectForeignTable points them at the new one.
    /// </summary>
    private sealed class ForeignKeyTargetFilter2
    {
        public Meta.QualifiedName oldForeignTable;
        public Meta.QualifiedName newForeignTable;

        internal bool TargetsForeignTable(global::ForeignKeyDefinition foreignKey)
        {
            // Uses exact qualified-name equality, so a name that differs only in its alias does
            // not match.
            return foreignKey.TargetForeignTableName == oldForeignTable;
        }

        internal void RedirectForeignTable(global::ForeignKeyDefinition foreignKey)
        {
            foreignKey.TargetForeignTableName = newForeignTable;
        }
    }

    private sealed class ColumnFilter
    {
        public Meta.Model.TableColumn column;

        internal bool UsesSourceColumn(global::ForeignKeyDefinition foreignKey)
        {
            // A key matches when this column's name appears anywhere among its source columns; the
            // comparison is exact string equality.
            return foreignKey.SourceColumns.AsSpan().Contains(column.Name);
        }
    }

    private struct LoadArgs
    {
        public string Name;
        public TransferStatistics Owner;
    }
}
