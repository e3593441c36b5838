/*
 * Builds target-side index and foreign-key definitions for each replicated table from its source
 * metadata, then drives the replication run itself. When a definition's columns cannot be found or
 * indexed, it reports the problem and skips that definition. The nested state's methods share
 * Owner for the engine, catalog, settings and reporting. ReplicateIndex relies on BuildIndex, and
 * ReplicateForeignKeys resolves the source table through ResolveTable before ReplicateConstraints
 * passes each constraint to BuildForeignKey. On the planner side, RunStagesAsync walks the
 * progress stages in order, stops on cancellation or the first failure, and always runs cleanup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter;
using MetaAdapter.Base.Import;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using Util.Telemetry;
using Util.Telemetry.Events;
using Index = Meta.Model.Index;
using Helper = Util.Helper;

public sealed partial class ReplicationPlanner
{
    private sealed partial class ReplicateTablesState
    {
        /// <summary>
        /// Creates a primary index of the replication subtype over the table, named by a fixed
        /// prefix plus the table name's identifier form, and attaches it only when BuildIndex
        /// returns a definition.
        /// </summary>
        internal void ReplicateIndex(TableReplicationConfig table)
        {
            var index = new Index(StringResources.GetString(-1029293726) + table.Name.ToIdentifierString(), table.Name, IndexType.Primary)
            {
                SubType = IndexSubType.ClusteredColumnStore
            };
            var definition = BuildIndex(table, index);
            if (definition != null)
            {
                table.AddIndex(definition);
            }
        }

        /// <summary>
        /// Returns null whenever the index cannot be built on the target: a column name does not
        /// resolve, a primary or unique index has a non-indexable column, a filtered index meets an
        /// older SQL Server, or an ordinary index has no indexable column. Messages are logged
        /// against the table's retry count.
        /// </summary>
        internal IndexDefinition3 BuildIndex(TableReplicationConfig table, Index index)
        {
            var builder = new IndexColumnBuilder
            {
                Context = this,
                Table = table,
                Index = index
            };
            // One unresolved name aborts the whole index, so a three-column index with one missing
            // column yields nothing rather than a two-column index.
            var columns = index.ColumnNames.Select(builder.FindColumnByName).ToArray();
            if (columns.Any(column => column == null))
            {
                Owner.ReportMessage(table.GetRetryCount(),
                    $"{StringResources.GetString(-1029292412)}{StringResources.GetString(-1029293673)}{index.Name}{StringResources.GetString(-1029292306)}{table.Name}{StringResources.GetString(-1029293633)}{Helper.CommaSeparatedArray(index.ColumnNames)}{StringResources.GetString(-1029266750)}");
                return null;
            }

            builder.Column = Creator.NewColumn(Owner.GetEngine(), StringResources.GetString(-1029270371));
            var indexable = columns.Where(builder.IsIndexable).ToArray();
            // Both lists start empty and AddIndexColumn fills them in column order, so the
            // resulting arrays follow the source index's order, restricted to indexable columns.
            builder.TargetIndexColumns = new List<IndexDefinition3.ColumnSpec>();
            builder.IndexColumns = new List<IndexDefinition3.ColumnSpec>();
            ReadOnlySpanExtensions.ForEach<CustomizedColumn>(indexable, builder.AddIndexColumn);

            // For primary or unique keys, any non-indexable column rejects the index. For example,
            // a unique index on (Id, Notes) where Notes is not indexable is skipped, not narrowed
            // to Id. Other index types fall through and keep only their indexable columns.
            if (ModelExtensions.IsPrimaryOrUnique(index.Type) && indexable.Length < columns.Length)
            {
                var kind = ModelExtensions.IsPrimary(index.Type) ? StringResources.GetString(-1029293622) : StringResources.GetString(-1029293609);
                // Each distinct target data type name of the rejected columns appears once in the
                // message, joined by the separator resource.
                var dataTypes = string.Join(StringResources.GetString(-1029244018),
                    columns.Where(builder.IsNotIndexable).Select(DelegateCache.Instance.GetTargetDataTypeName).Distinct());
                // The message appears only when index creation is enabled in the settings, but the
                // index is rejected either way.
                if (Owner.Catalog.GetProjectSettings().CreateIndexes)
                {
                    Owner.ReportMessage(table.GetRetryCount(),
                        $"{StringResources.GetString(-1029292412)}{StringResources.GetString(-1029293576)}{kind}{StringResources.GetString(-1029293590)}{index.Name}{StringResources.GetString(-1029292306)}{table.Name}{StringResources.GetString(-1029272992)}{ExtensionsMethods.Capitalize(dataTypes)}{StringResources.GetString(-1029294054)}");
                }
                return null;
            }

            // Filtered indexes are refused only when the engine is SQL Server and the database's
            // parent server reports a major version below 10.
            if (index.SubType == IndexSubType.Filtered && Owner.GetEngine().Type == EngineType.SQLServer && Database.ParentServer.MajorVersion < 10)
            {
                Owner.ReportMessage(table.GetRetryCount(),
                    $"{StringResources.GetString(-1029292412)}{StringResources.GetString(-1029293988)}{index.Name}{StringResources.GetString(-1029292306)}{table.Name}{StringResources.GetString(-1029293956)}{Database.ParentServer.Version}{StringResources.GetString(-1029293939)}");
                return null;
            }

            // With nothing indexable, replication and full-text indexes are still emitted with
            // empty column arrays, while every other subtype is dropped.
            if (indexable.Length == 0)
            {
                var subType = index.SubType;
                if (subType != IndexSubType.ClusteredColumnStore && subType != IndexSubType.FullText)
                {
                    return null;
                }
            }

            // The target name is the index name sanitized by the primary database, and the source
            // and target column specs come from the builder's lists.
            return new IndexDefinition3(index.Name, index.Type, index.SubType)
            {
                TargetName = Owner.GetPrimaryDatabase().Sanitized(index.Name, -1, null),
                CustomizedColumns = builder.IndexColumns.ToArray(),
                CustomizedTargetColumns = builder.TargetIndexColumns.ToArray(),
                Ordered = index.Ordered
            };
        }

        /// <summary>
        /// Any exception raised while resolving the table or outside the per-constraint handling is
        /// reported against the table rather than propagated, so one table's failure does not stop
        /// the caller.
        /// </summary>
        internal void ReplicateForeignKeys(TableReplicationConfig table)
        {
            try
            {
                // A missing source table is reported only when foreign-key creation is enabled.
                // Either way the method returns without touching the table's constraints.
                var sourceTable = ResolveTable(table, StringResources.GetString(-1029293858), Owner.Catalog.GetProjectSettings().CreateForeignKeys).Item2;
                if (sourceTable is null)
                {
                    return;
                }
                ReplicateConstraints(table, sourceTable);
            }
            catch (Exception ex)
            {
                Owner.ReportError(table.GetRetryCount(), StringResources.GetString(-1029293858), ex);
            }
        }

        internal void ReplicateConstraints(TableReplicationConfig table, Table sourceTable)
        {
            // Existing constraints are cleared first, so a repeated run rebuilds the list instead
            // of adding duplicates.
            table.ClearConstraints();
            var databaseTables = Owner.Catalog.GetTablesByAlias(table.Name.DatabaseAlias);
            foreach (var constraint in sourceTable.Constraints.Where(DelegateCache.Instance.IsTrustedCheckConstraint))
            {
                var matcher = new ForeignKeyMatcher { constraint = constraint };
                try
                {
                    // Candidate tables come only from the referencing table's database alias. When
                    // none matches, foreignTable is null and BuildForeignKey returns null, so the
                    // constraint is skipped without a message.
                    var foreignTable = databaseTables.FirstOrDefault(matcher.MatchesForeignTable);
                    var mapping = BuildForeignKey(matcher.constraint, table, foreignTable);
                    if (mapping == null)
                    {
                        continue;
                    }
                    table.AddConstraint(mapping);
                }
                catch (Exception ex)
                {
                    // Errors are reported per constraint, so one bad constraint does not stop the
                    // remaining ones.
                    Owner.ReportError(table.GetRetryCount(),
                        $"{StringResources.GetString(-1029293858)}{StringResources.GetString(-1029266606)}{matcher.constraint.Name}{StringResources.GetString(-1029243040)}", ex);
                }
            }
        }

        /// <summary>
        /// Returns null when either table is absent, the referenced table is not selected, or any
        /// local or referenced column cannot be resolved.
        /// </summary>
        internal ColumnMapping BuildForeignKey(Constraint constraint, TableReplicationConfig table, TableReplicationConfig foreignTable)
        {
            var resolver = new TableColumnResolver
            {
                SourceMapping = table,
                TargetMapping = foreignTable
            };
            if (table == null || foreignTable == null || !foreignTable.GetIsSelected())
            {
                return null;
            }

            // The constraint keeps its own name but takes the parent of the table's target name.
            // The primary database then sanitizes it, applies the configured name casing, and
            // reparses it with its name comparison mode; each step works on the previous step's
            // result.
            var targetName = constraint.Name.WithParent(table.TargetName?.Parent);
            targetName = Owner.GetPrimaryDatabase().Sanitized(targetName, -1);
            targetName = Owner.GetPrimaryDatabase().ApplyCasing(targetName, Owner.Options.GetNameCasing());
            targetName = QualifiedName.ParsedCaseSensitivity(targetName, Owner.GetPrimaryDatabase().NameComparisonMode);

            var sourceColumns = constraint.Columns.Select(resolver.FindSourceColumn).ToArray();
            var foreignColumns = constraint.ForeignColumns.Select(resolver.FindTargetColumn).ToArray();
            if (sourceColumns.Any(column => column == null))
            {
                return null;
            }
            if (foreignColumns.Any(column => column == null))
            {
                return null;
            }

            // The source-side referenced table name is rebound to the referencing table's database
            // alias, while the target side uses the referenced table's own target name.
            var foreignTableName = constraint.ForeignTableName.WithDatabaseAlias(table.Name.DatabaseAlias);
            return new ColumnMapping(constraint.Name)
            {
                TargetName = targetName,
                ForeignTableName = foreignTableName,
                TargetForeignTableName = foreignTable.TargetName,
                SourceColumns = sourceColumns.Select(DelegateCache.Instance.GetSourceColumnName).ToArray(),
                SourceForeignColumns = foreignColumns.Select(DelegateCache.Instance.GetColumnNameText).ToArray(),
                TargetColumns = sourceColumns.Select(DelegateCache.Instance.GetTargetColumnName).ToArray(),
                TargetForeignColumns = foreignColumns.Select(DelegateCache.Instance.GetTargetColumnLabel).ToArray(),
                TargetForeignKeyUpdateAction = constraint.UpdateAction,
                TargetForeignKeyDeleteAction = constraint.DeleteAction,
                IsSelfReferencing = constraint.IsSelfReferencing()
            };
        }

        /// <summary>
        /// Returns the database together with the table, and the table is null when not found. The
        /// error is reported only when reportMissing is true.
        /// </summary>
        internal (IDatabase, Table) ResolveTable(TableReplicationConfig table, string operation, bool reportMissing)
        {
            var database = Owner.GetTableDatabase(table);
            var sourceTable = database.FindTable(table.Name);
            if (sourceTable is null & reportMissing)
            {
                Owner.ReportError(table.GetRetryCount(),
                    $"{operation}{StringResources.GetString(-1029293885)}{table.Name}{StringResources.GetString(-1029293291)}", null);
            }
            return (database, sourceTable);
        }
    }

    private async Task<ResultTuple> ResetIdentityCountersAsync()
    {
        // Only tables with a usable incrementing column are counted, so the notifier's item count
        // matches the tables processed. Tables without a single target name get a message instead
        // of a work item.
        var tables = GetTables().Where(DelegateCache.Instance.HasUsableIncrementingColumn).ToArray();
        Notifier.SetCounter(tables.Length);
        foreach (var table in tables)
        {
            var targetName = GetSingleTargetName(table);
            if (targetName == null)
            {
                ReportMessage(table.GetRetryCount(),
                    $"{StringResources.GetString(-1029293313)}{table.TargetName}{StringResources.GetString(-1029293131)}");
            }
            else
            {
                var reference = new TableReference(table.Name, table.TargetName, targetName);
                var workItem = new WorkItem2
                {
                    Type = WorkItemType.ResetIdentityCounters,
                    Context = GetStorage()
                };
                // Each work item carries the table's retry count as its target id and a reference
                // linking the source name, target name and resolved single target name.
                workItem.SetTargetId(table.GetRetryCount());
                workItem.SetIdentityReset(reference);
                EnqueueSourceTarget(workItem);
            }
        }
        // Work items run from the queue, so waiting for idle makes the method finish only after
        // every queued reset has run. The result is always Success; per-table problems surface
        // only as messages.
        await WaitForIdleAsync();
        return ResultTuple.Success;
    }

    private async Task ResetStageAsync()
    {
        // The elapsed clock restarts for each stage. Leftover queued work throws, and
        // RunStagesAsync then records the stage as failed.
        ElapsedClock.Restart();
        if (WorkerQueue.Count > 0)
        {
            throw new Exception(StringResources.GetString(-1029293415));
        }

        // Only at the connecting stage are the persistent and temporary table name registries
        // emptied and all importers cleaned up, so later stages keep the names recorded earlier.
        if (GetStage() == ProgressStage.Connecting)
        {
            ImportScheduler.PersistentTableNames.Clear();
            ImportScheduler.TemporaryTableNames.Clear();
            await IDataImporter.CleanupAll(null);
        }

        await Notifier.OnStageStartAsync(new StageHolder(GetStage()));
    }

    private async Task<ResultTuple> RunStagesAsync()
    {
        var result = ResultTuple.Success;
        SetStage(ProgressStage.Unknown);
        try
        {
            try
            {
                var stages = await Notifier.GetStagesAsync(GetProgressStages);
                foreach (var stage in stages)
                {
                    // Checked before each stage, so a cancellation or a failed stage stops later
                    // stages from starting.
                    if (GetCancellationToken().IsCancellationRequested || result.Failed)
                    {
                        break;
                    }

                    SetStage(stage);
                    await ExecuteStagesAsync();
                    // Stage work runs on a thread-pool thread, keeping the awaiting context free
                    // while it executes.
                    result = await Task.Run(() => ExecuteCurrentStage());
                    await OnStageCompletedAsync(result);
                    // Only a genuine failure records the stage as the previous stage; a cancelled
                    // result does not.
                    if (result.Failed && !result.Cancelled)
                    {
                        SetPreviousStage(stage);
                    }
                }
            }
            catch (OperationCanceledException)
            {
                result = ResultTuple.Canceled;
            }
            catch (Exception ex)
            {
                // An exception raised while cancellation is requested counts as a cancellation, so
                // no telemetry or error record is sent.
                if (GetCancellationToken().IsCancellationRequested)
                {
                    result = ResultTuple.Canceled;
                }
                else
                {
                    // The Replicator app sends only the stack trace text, while other apps send
                    // the exception object.
                    if (Helper.AppName == AppName.Replicator)
                    {
                        TelemetrySvc.Send(new RunErrorEvent(ex.StackTrace, null, Array.Empty<(string, string)>()));
                    }
                    else
                    {
                        TelemetrySvc.Send(new RunErrorEvent(ex, null, Array.Empty<(string, string)>()));
                    }

                    result = ResultTuple.Failure(ex.Message, StringResources.GetString(-1029294842));
                    var details = Helper.StackedExceptionDetails(ex);
                    // The published record carries the current stage number, the exception message
                    // and the stacked details of its inner exceptions.
                    var record = new DerivedRecord();
                    record.SetStageId((int)GetStage());
                    record.Message = ex.Message;
                    record.SetDetails(details);
                    Notifier.OnSessionChanged(record);
                }
            }
        }
        finally
        {
            // This runs on every path, even after an exception. Any cancellation request or
            // cancelled result is logged and normalized to Canceled, and cleanup then runs before
            // the result is returned.
            if (GetCancellationToken().IsCancellationRequested || result.Cancelled)
            {
                Helper.DebugLog(StringResources.GetString(-1029294793), null, null);
                result = ResultTuple.Canceled;
            }

            await RunCleanupAsync();
        }

        return result;
    }
}
