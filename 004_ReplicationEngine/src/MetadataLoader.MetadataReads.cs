/*
 * Builds the metadata-read work for a migration run and settles which tables take part.
 * MetadataRunContext turns each source database and the shared target request into ReadMetadata
 * work items and then waits on the owner's FinishPendingWorkAsync. LoadTablesAsync and
 * ReplicateTablesStateMachine then choose the table list, mark tables selected, number them with
 * run ids and register them. On recovery runs, the pending work items narrow that list and get
 * source slices. The smaller classes are single-purpose predicates and factories over columns,
 * indexes and foreign keys, and DelegateCache keeps reusable delegates for them.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using MetaAdapter.Base.BaseDatabases;
using MetaAdapter.Base.Model;
using MetaAdapter.Dbs.Siard;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    private sealed partial class ComparisonGroup
    {
        /// <summary>
        /// True when the column's name is among the table's selected column names, so unselected
        /// columns of the same table return false.
        /// </summary>
        internal bool IsColumnInTable(TableColumn column) => Table.GetSelectedColumnNames().Contains(column.Name);
    }

    /// <summary>
    /// Holds the state for one pass of queuing metadata reads: the databases to read, the shared
    /// target request, and a running count of queued items reported to the dispatcher.
    /// </summary>
    private sealed class MetadataRunContext
    {
        public MetadataLoader Owner;
        public IDatabase[] Databases;
        public SectionReference TargetRequest;
        public bool SkipTableLoad;
        /// <summary>
        /// Grows by one for every item that passes the flag filters in EnqueueMetadataWork and is
        /// never reset here, so the reported count covers the whole context's life.
        /// </summary>
        public int WorkItemCounter;

        /// <summary>
        /// Source reads are queued before the target read, and the returned task completes only
        /// when the owner has finished all pending work, including these items.
        /// </summary>
        internal Task QueueAllMetadata()
        {
            QueueSourceBasicMetadata();
            QueueTargetBasicMetadata();
            return Owner.FinishPendingWorkAsync();
        }

        /// <summary>
        /// Each database gets its own request tagged with its alias; whether it is deferred follows
        /// the database's IncludeViews setting.
        /// </summary>
        internal void QueueSourceBasicMetadata()
        {
            foreach (var database in Databases)
            {
                var request = new SectionReference();
                request.SetTag(database.Name.DatabaseAlias);
                request.SetIsDeferred(database.Info.IncludeViews);
                EnqueueMetadataWork(request, MetadataSection.SourceBasic, null);
            }
        }

        internal void QueueTargetBasicMetadata()
        {
            EnqueueMetadataWork(TargetRequest, MetadataSection.TargetBasic, null);
        }

        /// <summary>
        /// Queues the full source section per database plus one target read, then waits for the
        /// queued work like QueueAllMetadata does.
        /// </summary>
        internal Task QueueSourceMetadata()
        {
            foreach (var database in Databases)
            {
                var request = new SectionReference();
                request.SetTag(database.Name.DatabaseAlias);
                request.SetIsDeferred(database.Info.IncludeViews);
                EnqueueMetadataWork(request, MetadataSection.Source, null);
            }

            // A target whose tables are expected to exist needs its full metadata; otherwise only
            // its schemas are read, because the tables will be created.
            var targetSection = Owner.replicationOptions.GetTableCreation() == TableCreation.ExpectExisting
                ? MetadataSection.Target
                : MetadataSection.TargetBasic;
            EnqueueMetadataWork(TargetRequest, targetSection, null);
            return Owner.FinishPendingWorkAsync();
        }

        /// <summary>
        /// Queues per-table reads for every current table and, for tables expected to exist, a
        /// per-table target read; filePaths is shared across the loop so an Excel file is read
        /// once.
        /// </summary>
        internal Task QueueTableMetadata(bool readAll)
        {
            var filePaths = new HashSet<string>();
            // Because && binds tighter than ||, this is readAll, or else creation is not
            // ExpectExisting and the target cannot read everything at once. Example: readAll
            // false, creation Create, target without bulk read gives true.
            var readTargetTables = readAll || Owner.replicationOptions.GetTableCreation() != TableCreation.ExpectExisting && !Owner.GetDatabase().CanReadAllMetadataAtOnce;
            foreach (var table in Owner.GetTables())
            {
                var database = Owner.GetDatabaseByAlias(table.GetSourceName().DatabaseAlias);
                QueueSingleTableMetadata(table, database, filePaths, readAll);
                if (table.GetTableCreation() == TableCreation.ExpectExisting)
                    QueueSingleTableTarget(table, database, readTargetTables);
            }
            return Owner.FinishPendingWorkAsync();
        }

        /// <summary>
        /// Skips databases that already return all metadata in one read unless readAll forces
        /// per-table reads.
        /// </summary>
        internal void QueueSingleTableMetadata(ReplicationTable table, IDatabase database, ISet<string> filePaths, bool readAll)
        {
            if (database.CanReadAllMetadataAtOnce && !readAll)
                return;

            // For Excel, Add returns false on a file path seen before, so only the first table
            // from each workbook queues a read; other engines never touch filePaths thanks to
            // short-circuiting.
            if (database.Engine.Type == EngineType.Excel && !filePaths.Add(table.GetSourceName().FilePath))
                return;

            var request = new SectionReference();
            request.SetTag(database.Name.DatabaseAlias);
            request.SetIsDeferred(database.Info.IncludeViews);
            EnqueueMetadataWork(request, MetadataSection.SingleTable, table.GetSourceName());
        }

        /// <summary>
        /// Queues a target read for one table unless the target reads everything at once and force
        /// is false, or the target is file based, which always returns early.
        /// </summary>
        internal void QueueSingleTableTarget(ReplicationTable table, IDatabase database, bool force)
        {
            if (Owner.GetDatabase().CanReadAllMetadataAtOnce && !force || Owner.GetDatabase() is BaseFileDatabase)
                return;

            // An explicit target name wins; otherwise the name is derived from the source name,
            // the source and target databases and the replication options.
            var targetName = table.GetTargetName().IsNullOrEmpty()
                ? ReplicationTable.ResolveQualifiedName(table.GetSourceName(), database, Owner.GetDatabase(), Owner.replicationOptions, true)
                : table.GetTargetName();
            EnqueueMetadataWork(TargetRequest, MetadataSection.SingleTableTarget, targetName);
        }

        /// <summary>
        /// Reads metadata for every database, keeps the current tables that now resolve, then
        /// widens or replaces the table list from the selection options.
        /// </summary>
        internal async Task LoadTablesAsync()
        {
            await IEnumerableExtensions.ForEachAsync<IDatabase>(Owner.metaContext.GetDatabases(), ReadDatabaseMetadataAsync);

            // Only tables whose source name is found in the loaded metadata survive; the rest are
            // dropped from the list below.
            var loadedTables = new List<ReplicationTable>(Owner.GetTables().Length);
            foreach (var table in Owner.GetTables())
            {
                if (Owner.metaContext.FindTable(table.GetSourceName()) != null)
                    loadedTables.Add(table);
            }

            // With SkipTableLoad the metadata is still read, but the table list is left as it was
            // and the filtered list is discarded.
            if (SkipTableLoad)
                return;

            Owner.SetTables(loadedTables.ToArray());
            // An empty list means no known table resolved, so the list is rebuilt from the options
            // instead of leaving the run with nothing.
            if (Owner.GetTables().Length == 0)
            {
                if (Owner.databaseOptions.HasQualifiedNames)
                {
                    // Explicit names that do not resolve are skipped; the list then holds every
                    // selected table, including ones selected before this call.
                    foreach (var name in Owner.databaseOptions.QualifiedNames)
                        Owner.metaContext.FindTable(name)?.SetIsSelected(true);

                    Owner.SetTables(Owner.metaContext.GetTables().Where(table => table.IsSelected()).ToArray());
                }
                else
                {
                    // Without explicit tables every table is taken and marked selected.
                    Owner.SetTables(Owner.metaContext.GetTables().ToArray());
                    ReadOnlySpanExtensions.ForEach<ReplicationTable>(Owner.GetTables(), table => table.SetIsSelected(true));
                }
            }
            else if (!Owner.databaseOptions.HasQualifiedNames && Owner.databaseOptions.TableSelection != TableSelection.Selected)
            {
                Owner.SetTables(Owner.metaContext.GetTables().ToArray());
            }
        }

        internal Task ReadDatabaseMetadataAsync(IDatabase database)
        {
            return Owner.metaContext.ReplaceDatabaseAsync(database.Name.DatabaseAlias, database, false);
        }

        /// <summary>
        /// Builds one ReadMetadata work item for a section and optional table name and hands it to
        /// the owner for source and target processing.
        /// </summary>
        internal void EnqueueMetadataWork(SectionReference request, MetadataSection section, QualifiedName name)
        {
            // With the flagged-only option, unflagged requests are dropped; with skip-flagged,
            // flagged ones are. Dropped requests do not advance WorkItemCounter.
            if (Owner.replicationOptions.GetFlaggedOnly() && !request.GetIsFlagged())
                return;

            if (Owner.replicationOptions.GetSkipFlagged() && request.GetIsFlagged())
                return;

            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.ReadMetadata);
            // Section and reference are set on the clone rather than on request, since the same
            // TargetRequest is passed for every target read.
            var readInfo = request.Clone();
            readInfo.SetSection(section);
            readInfo.SetReference(name);
            workItem.SetMetadataReadInfo(readInfo);
            // The count goes up before dispatch, so the reported number already includes this
            // item. Example: two source databases and one target in QueueAllMetadata report 1, 2,
            // then 3.
            WorkItemCounter++;
            Owner.messageDispatcher.ReportQueuedWorkItems(WorkItemCounter);
            Owner.EnqueueSourceAndTargetWork(workItem);
        }
    }

    /// <summary>
    /// Predicates that match selected tables whose source alias equals this database's alias.
    /// </summary>
    private sealed class DatabaseContext
    {
        public IDatabase Database;

        internal bool HasPendingInDatabase(ReplicationTable table)
        {
            return table.IsSelected() && table.GetSourceName().DatabaseAlias == Database.Name.DatabaseAlias;
        }

        internal bool HasPendingInSameDatabase(ReplicationTable table)
        {
            return table.IsSelected() && table.GetSourceName().DatabaseAlias == Database.Name.DatabaseAlias;
        }
    }

    /// <summary>
    /// Hand-written async state machine over AsyncTaskMethodBuilder for choosing tables, assigning
    /// run ids and registering them. State 0 means waiting for pending work items, 1 means waiting
    /// for table registration, -1 means running, -2 means done. The caller must set State to a
    /// value other than 0 or 1 before the first MoveNext, because those values mean resume.
    /// </summary>
    private struct ReplicateTablesStateMachine : IAsyncStateMachine
    {
        public int State;
        public AsyncTaskMethodBuilder Builder;
        public MetadataLoader Owner;
        public bool IncludeAllTables;
        public QualifiedName[] TableNames;
        public TableSelection Selection;
        /// <summary>
        /// Created in SelectTables, it carries the pending work items and the run id counter
        /// between steps, and is cleared when the machine finishes either way.
        /// </summary>
        private RunIdAssigner FilterState;
        private TaskAwaiter<IEnumerable<WorkItemState>> WorkItemsAwaiter;
        private TaskAwaiter OperationAwaiter;

        /// <summary>
        /// Each call either starts from the default branch or resumes after an await. An early
        /// return leaves the rest to a later call. Completion and any exception are reported once
        /// through Builder.
        /// </summary>
        void IAsyncStateMachine.MoveNext()
        {
            var owner = Owner;
            try
            {
                switch (State)
                {
                    case 0:
                    {
                        // The awaiter is copied out and its field reset, then State set to -1
                        // before GetResult, so a failure lands in the catch and is not treated as
                        // a resume.
                        var awaiter = WorkItemsAwaiter;
                        WorkItemsAwaiter = default;
                        State = -1;
                        ApplyPendingWorkItems(owner, awaiter.GetResult());
                        // A true result means registration has suspended the machine, so this call
                        // must stop; the resumed call runs ApplySourceSlices.
                        if (AssignRunIds(owner))
                            return;
                        break;
                    }
                    case 1:
                    {
                        var awaiter = OperationAwaiter;
                        OperationAwaiter = default;
                        State = -1;
                        // GetResult rethrows a failed registration, which the catch turns into a
                        // faulted task.
                        awaiter.GetResult();
                        break;
                    }
                    default:
                    {
                        SelectTables(owner);
                        // Starts with no work items, so ApplySourceSlices does nothing unless the
                        // recovery branch fills them.
                        FilterState.WorkItems = Array.Empty<WorkItemState>();
                        if (owner.GetOperation() == ReplicationOperation.Recovery)
                        {
                            // An empty type array is passed as the filter; the pending items then
                            // narrow the table list in ApplyPendingWorkItems.
                            var awaiter = owner.messageDispatcher.ListWorkItemsAsync().GetAwaiter();
                            if (!awaiter.IsCompleted)
                            {
                                State = 0;
                                WorkItemsAwaiter = awaiter;
                                // The builder resumes MoveNext with State 0 when the task
                                // completes; fields on this struct, including FilterState, are
                                // what carry over to that call.
                                Builder.AwaitUnsafeOnCompleted(ref awaiter, ref this);
                                return;
                            }
                            ApplyPendingWorkItems(owner, awaiter.GetResult());
                        }

                        if (AssignRunIds(owner))
                            return;
                        break;
                    }
                }

                // Reached only after run ids are assigned and registration, if any, has finished,
                // so slices use the final run ids.
                ApplySourceSlices(owner);
            }
            catch (Exception exception)
            {
                // State -2 marks completion. FilterState is dropped so its work items and planner
                // are no longer held.
                State = -2;
                FilterState = null;
                Builder.SetException(exception);
                return;
            }

            State = -2;
            FilterState = null;
            Builder.SetResult();
        }

        /// <summary>
        /// Sets the owner's table list from explicit names when given, else from the Selection
        /// mode.
        /// </summary>
        private void SelectTables(MetadataLoader owner)
        {
            FilterState = new RunIdAssigner();
            FilterState.Planner = Owner;
            if (IncludeAllTables)
                IEnumerableExtensions.ForEach<ReplicationTable>(owner.metaContext.GetTables(), FilterState.AssignTable);

            if (TableNames != null && TableNames.Length != 0)
            {
                // Names with a table part are looked up directly, and names that do not resolve
                // are dropped.
                var namedTables = TableNames
                    .Where(name => name.Name.HasContent())
                    .Select(name => owner.metaContext.FindTable(name))
                    .Where(table => table != null);
                // A name with an empty table part but a schema stands for every table in that
                // schema.
                var schemaTables = TableNames
                    .Where(name => name.Name.IsNullOrEmpty() && name.Parent.HasContent())
                    .Select(name => name.Parent)
                    .SelectMany(schema => owner.metaContext.GetTablesInSchema(schema));
                // Union and DistinctBy on source name keep each table once. Example: dbo.Orders
                // plus a bare dbo schema yields Orders once with the other dbo tables.
                owner.SetTables(namedTables.Union(schemaTables).DistinctBy(table => table.GetSourceName()).ToArray());
                ReadOnlySpanExtensions.ForEach<ReplicationTable>(owner.GetTables(), table => table.SetIsSelected(true));
            }
            else
            {
                // An unknown Selection value throws, and MoveNext turns that into a faulted task.
                owner.SetTables(Selection switch
                {
                    TableSelection.None => Array.Empty<ReplicationTable>(),
                    TableSelection.All => owner.metaContext.GetTables().ToArray(),
                    TableSelection.Selected => owner.metaContext.GetSelectedTables().ToArray(),
                    TableSelection.Unselected => owner.metaContext.GetUnselectedTables().ToArray(),
                    _ => throw new SwitchExpressionException(Selection)
                });
            }
        }

        /// <summary>
        /// On recovery the list becomes every table that has a pending work item, replacing
        /// whatever SelectTables chose. The items are stored as an array because ApplySourceSlices
        /// walks them again.
        /// </summary>
        private void ApplyPendingWorkItems(MetadataLoader owner, IEnumerable<WorkItemState> workItems)
        {
            FilterState.WorkItems = workItems.ToArray();
            owner.SetTables(owner.metaContext.GetTables().Where(FilterState.HasWorkItem).ToArray());
        }

        /// <summary>
        /// Returns true only when registration has suspended the machine. The caller must then
        /// return at once and leave completion to the resumed call.
        /// </summary>
        private bool AssignRunIds(MetadataLoader owner)
        {
            // The counter restarts at zero each time, so run ids are numbered afresh for the
            // current table list in its order.
            FilterState.runId = 0;
            ReadOnlySpanExtensions.ForEach<ReplicationTable>(owner.GetTables(), FilterState.AssignRunId);

            var operation = owner.GetOperation();
            // Fetch-only operations get run ids but skip registration with the dispatcher.
            if (operation == ReplicationOperation.FetchDdl || operation == ReplicationOperation.MetadataFetch)
                return false;

            var awaiter = owner.messageDispatcher.OnRecordsChanged(owner.GetTables()).GetAwaiter();
            if (!awaiter.IsCompleted)
            {
                State = 1;
                OperationAwaiter = awaiter;
                Builder.AwaitUnsafeOnCompleted(ref awaiter, ref this);
                return true;
            }

            awaiter.GetResult();
            return false;
        }

        /// <summary>
        /// Gives each pending work item the run id of the first table it matches. Items matching no
        /// table, or tables with no run id, keep their slice as is.
        /// </summary>
        private void ApplySourceSlices(MetadataLoader owner)
        {
            foreach (var workItem in FilterState.WorkItems)
            {
                var filter = new TargetFilter();
                filter.sourceTable = workItem;
                var runId = owner.GetTables().FirstOrDefault(filter.MatchesTable)?.GetRunId();
                if (runId.HasValue)
                    filter.sourceTable.SetSourceSlice(runId.Value);
            }
        }

        void IAsyncStateMachine.SetStateMachine(IAsyncStateMachine stateMachine)
        {
            Builder.SetStateMachine(stateMachine);
        }
    }

    /// <summary>
    /// Builds foreign-key column pairs where the primary column name at a position is paired with
    /// the child column at that same index.
    /// </summary>
    private sealed class ForeignKeyColumnFactory
    {
        public ForeignKeyDefinition2 ForeignKey;

        internal FkColumnModel CreateForeignKeyColumn(string primaryColumnName, int index)
        {
            // index must lie within the child column list, or the indexer throws.
            return new FkColumnModel { PkColumnName = primaryColumnName, FkColumnName = ForeignKey.GetChildColumns()[index] };
        }
    }

    /// <summary>
    /// Matches another column to the stored one by exact string equality of column names.
    /// </summary>
    private sealed class ColumnMatcher
    {
        public ColumnDefinition Column;

        internal bool MatchesColumnName(ColumnDefinition other)
        {
            return other.GetColumnName() == Column.GetColumnName();
        }
    }

    /// <summary>
    /// Keeps indexes and foreign keys that belong to a chosen set of tables.
    /// </summary>
    private sealed class TableNameFilter
    {
        public HashSet<QualifiedName> TableNames;

        internal bool IsIndexOnTable(TableIndexInfo index)
        {
            return TableNames.Contains(index.TableName);
        }

        /// <summary>
        /// Both ends must be in the set. Example: a key from Orders to Customers is kept only when
        /// both tables are chosen, so no key points to a table left out.
        /// </summary>
        internal bool IsForeignKeyBetweenTables(TableFkInfo foreignKey)
        {
            return TableNames.Contains(foreignKey.TableName) && TableNames.Contains(foreignKey.ForeignTableName);
        }
    }

    [Serializable]
    private sealed partial class DelegateCache
    {
        /// <summary>
        /// Static slots for delegates bound to Instance's methods. They are filled on first use
        /// with ??=, as in HasCreatedFlagColumnsItem, so the same delegate is reused afterwards.
        /// </summary>
        public static Func<QualifiedName, bool> NameHasContent;
        public static Func<ReplicationTable, bool> TableIsNotNull;
        public static Func<QualifiedName, bool> HasParentOnly;
        public static Func<QualifiedName, string> GetParentName;
        public static Func<ReplicationTable, QualifiedName> GetTableIdentity;
        public static Action<ReplicationTable> MarkTableSelected;
        public static Func<ReplicationTable, QualifiedName> GetTableSourceName;
        public static Func<QualifiedName, bool> IsNamedQualifier;
        public static Func<TableFkInfo, QualifiedName> GetForeignTableName;
        public static Func<ReplicationTable, bool> IsTableLoaded;
        public static Func<ReplicationTable, bool> IsTableResolved;
        public static Func<ReplicationTable, bool> IsRecreateTable;
        public static Func<ReplicationTable, bool> IsTableFlagged;
        public static Func<ReplicationTable, bool> HasDataCopying;
        public static Func<ReplicationTable, bool> IsDeltaCopy;
        public static Func<ReplicationTable, bool> HasPrimaryKeyName;
        public static Func<ReplicationTable, bool> HasUniqueKeyName;
        public static Func<ReplicationTable, bool> HasAnyKeyName;
        public static Func<ReplicationTable, bool> IsTableDirty;
        public static Func<ReplicationTable, bool> IsTableTracked;
        public static Func<IDatabase, bool> ShouldExportDatabase;
        public static Func<ReplicationTable, QualifiedName> GetTableExplicitName;
        public static Func<IDatabase, string> GetDatabaseAlias;
        public static Func<ReplicationTable, bool> IsTrackedLoaded;
        public static Func<ReplicationTable, bool> IsTableCreatedLoaded;
        public static Func<IndexDefinition, bool> IsNotPrimaryUnique;
        public static Func<(ReplicationTable, IndexDefinition), bool> IsSupportedIndex;
        public static Func<(ReplicationTable, IndexDefinition), bool> IsNotClusteredIndex;
        public static Func<(ReplicationTable, IndexDefinition), bool> IsSubTypeFour;
        public static Func<(ReplicationTable, IndexDefinition), IndexType> GetIndexType;
        public static Func<(ReplicationTable, IndexDefinition), IndexSubType> GetIndexSubType;
        public static Func<(ReplicationTable, IndexDefinition), string> GetIndexTargetName;
        public static Func<ColumnDefinition, bool> IsNullColumn;
        public static Func<string, bool> IsBlankName;
        public static Func<IndexDefinition.IndexColumnSpec, string> GetIndexColumnName;
        public static Func<string, IndexColumnModel> CreateIndexColumn;
        public static Func<ReplicationTable, bool> IsChildTable;
        public static Func<ReplicationTable, string> GetParentOfTable;
        public static Func<IDatabase, IEnumerable<UserDataType>> GetUserDataTypes;
        public static Func<UserDataType, string> GetUserDataTypeParent;
        public static Func<ColumnDefinition, bool> HasDefinedColumn;
        public static Func<ReplicationTable, bool> HasCreatedFlagColumns;
        public static Func<ColumnDefinition, bool> HasFlagColumn;
        public static Func<ReplicationTable, bool> HasLoadedFlagColumns;
        public static Func<ColumnDefinition, bool> IsFlagColumn;
        public static Func<ColumnDefinition, string> GetColumnInfo;
        public static Func<ReplicationTable, bool> IsNotFailedDropping;
        public static Func<ReplicationTable, bool> IsMultiRowTable;
        public static Func<ReplicationTable, int> GetRowCount;
        public static Func<ColumnDefinition, string> GetColumnName;
        public static Func<ColumnDefinition, ValueHolder<string>> GetColumnSeeds;
        public static Func<ValueHolder<string>, bool> HasSeedValue;
        public static Func<ValueHolder<string>, string> GetSeedValue;
        public static Func<ValueHolder<string>, string> GetSeedText;
        public static Func<IGrouping<string, string>, bool> HasGroupedKeys;
        public static Func<ColumnDefinition, bool> IsColumnSelected;
        public static Func<ColumnDefinition, string> GetColumnTypeName;
        public static Func<ColumnDefinition, TableColumn> GetTableColumn;
        public static Func<TableColumn, LoaderColumnInfo> ToLoaderColumnInfo;
        public static Func<ColumnDefinition, bool> IsColumnIncluded;
        public static Func<ReplicationTable, bool> IsTableIncluded;
        public static Func<ReplicationTable, bool> IsTableRequired;
        public static Func<ReplicationTable, bool> IsTableReady;
        public static Func<ReplicationTable, bool> IsTableSynced;
        public static Func<ReplicationTable, bool> IsTableMapped;
        public static Func<ColumnDefinition, bool> IsColumnMapped;
        public static Func<ReplicationTable, bool> IsTableAllowed;
        public static Func<ColumnDefinition, bool> IsColumnAllowed;
        public static Func<ReplicationTable, bool> IsTableIgnored;
        public static Func<(ReplicationTable, QualifiedName), bool> IsTableNameMatch;
        public static Func<TableFkInfo, QualifiedNamePair> GetForeignKeyPlan;
        public static Func<ReplicationTable, bool> IsTableSelectable;
        public static Func<ReplicationTable, QualifiedName> GetTableQualifiedName;
        public static Func<IDatabase, bool> IsDatabaseEnabled;
        public static Func<ReplicationTable, (ReplicationTable, QualifiedName, bool, TableCreationStatus, TableCreation, ImmutableArray<ColumnDefinition>)> BuildTableTuple;
        public static Action<(ReplicationTable, QualifiedName, bool, TableCreationStatus, TableCreation, ImmutableArray<ColumnDefinition>)> ApplyTableTuple;
        public static Action<ReplicationTable> ResetTable;
        public static Action<(ReplicationTable, QualifiedName, bool, TableCreationStatus, TableCreation, ImmutableArray<ColumnDefinition>)> ProcessTableTuple;
        public static Action<(ReplicationTable, QualifiedName, bool, TableCreationStatus, TableCreation, ImmutableArray<ColumnDefinition>)> CommitTableTuple;
        public static Action<(ReplicationTable, QualifiedName, bool, TableCreationStatus, TableCreation, ImmutableArray<ColumnDefinition>)> FinalizeTableTuple;
        public static Func<ReplicationTable, long?> GetTableRowEstimate;
        public static Func<ReplicationTable, long?> GetTableRowCount;
        public static Func<ReplicationTable, int> GetTableOrdinal;
        public static Func<ReplicationTable, bool> IsTableOrdered;
        public static Action<ReplicationTable> ApplyTableOrder;
        public static Func<TableColumn, bool> IsColumnNullable;
        public static Func<global::ForeignKeyDefinition, bool> IsColumnReference;
        public static Func<global::ForeignKeyDefinition, IEnumerable<string>> GetColumnReferenceNames;
        public static Func<ReplicationTable, bool> IsTableEligible;
        public static Func<ReplicationTable, QualifiedName> GetEligibleTableName;
        public static Func<ColumnDefinition, string> GetColumnAlias;
        public static Func<ReplicationTable, (QualifiedName, IEnumerable<string>)> GetTableColumnNames;
        public static Func<global::ForeignKeyDefinition, bool> IsColumnReferenceValid;
        public static Func<ReplicationTable, QualifiedName> GetTableRootName;
        public static Func<QualifiedName, string> GetQualifiedNameText;
        public static Func<IDatabase, bool> IsDatabaseActive;
        public static Func<SiardColumn, DirectTableWriterInfo.ColumnInfo> ToDirectColumnInfo;
        public static Func<ReplicationTable, bool> IsTableDirect;
        public static Func<ReplicationTable, QualifiedName> GetTableDirectName;
        public static Func<TableFkInfo, QualifiedName> GetForeignKeyTableName;
        public static Func<ReplicationTable, bool> IsTableWritable;
        public static Func<ReplicationTable, QualifiedName> GetTableWriteName;
        public static Func<ReplicationTable, QualifiedName> GetTableTargetName;
        public static Func<ReplicationTable, QualifiedName> GetTableSourceKey;
        public static Action<IDatabase> ProcessDatabase;
        public static Func<ReplicationTable, bool> IsTableProcessed;
        public static Action<ReplicationTable> ProcessTable;
        public static Func<ReplicationTable, long> GetTableSizeBytes;
        public static Func<TableColumn, bool> IsColumnIdentity;
        public static Func<TableColumn, ColumnDataType> GetColumnDataType;
        public static Func<ColumnDefinition, bool> IsColumnKey;
        public static Func<Meta.Model.Index, bool> IsIndexUnique;
        public static Func<Meta.Model.Index, string> GetIndexName;
        public static Func<ReplicationTable, bool> IsTableIndexed;
        public static Func<ReplicationTable, QualifiedName> GetTableIndexName;
        public static Func<TableIndexInfo, QualifiedName> GetIndexTableName;
        public static Func<TableFkInfo, QualifiedName> GetForeignKeyName;
        public static Func<ReplicationTable, IEnumerable<global::ForeignKeyDefinition>> GetTableReferences;
        public static Func<ReplicationTable, bool> IsTableConstrained;
        public static Func<ReplicationTable, bool> IsTableSequenced;
        public static Func<Meta.Model.Index, bool> IsIndexClustered;
        public static Func<ColumnDefinition, bool> IsColumnPrimary;
        public static Func<ColumnDefinition, string> GetColumnPrimaryName;
        public static Func<Constraint, bool> IsConstraintActive;
        public static Func<ColumnDefinition, bool> IsColumnForeign;
        public static Func<ColumnDefinition, bool> IsColumnUnique;
        public static Func<ColumnDefinition, string> GetColumnForeignName;
        public static Func<ColumnDefinition, string> GetColumnUniqueName;
        public static Func<ColumnDefinition, string> GetColumnDefaultName;
        public static Func<ColumnDefinition, string> GetColumnCheckName;

        /// <summary>
        /// The single instance whose methods the cached delegates point at.
        /// </summary>
        public static readonly DelegateCache Instance = new DelegateCache();

        internal bool HasNameContent(QualifiedName name)
        {
            return name.Name.HasContent();
        }

        internal bool IsNotNullTable(ReplicationTable table)
        {
            return table != null;
        }

        /// <summary>
        /// True for a schema-only name, the same form SelectTables expands into every table of the
        /// schema.
        /// </summary>
        internal bool IsParentOnlyName(QualifiedName name)
        {
            return name.Name.IsNullOrEmpty() && name.Parent.HasContent();
        }

        internal string GetParentNameText(QualifiedName name)
        {
            return name.Parent;
        }

        internal QualifiedName GetTableIdentityName(ReplicationTable table)
        {
            return table.GetSourceName();
        }

        internal void SelectTable(ReplicationTable table)
        {
            table.SetIsSelected(true);
        }

        internal bool IsTableNotNull(ReplicationTable table)
        {
            return table != null;
        }

        internal bool IsTableResolvedItem(ReplicationTable table)
        {
            return table != null;
        }

        internal bool IsRecreateMode(ReplicationTable table)
        {
            return table.GetTableCreation() == TableCreation.Recreate;
        }

        internal bool IsTableFlaggedItem(ReplicationTable table)
        {
            return table.IsManuallyMapped();
        }

        internal bool HasCopyMode(ReplicationTable table)
        {
            return table.GetDataCopying() != DataCopying.None;
        }

        internal bool IsDeltaMode(ReplicationTable table)
        {
            return table.GetDataCopying() == DataCopying.Delta;
        }

        /// <summary>
        /// Tests CutOffColumnName only, despite the method's name.
        /// </summary>
        internal bool HasPrimaryKeyNameItem(ReplicationTable table)
        {
            return table.CutOffColumnName.HasContent();
        }

        internal bool HasUniqueKeyNameItem(ReplicationTable table)
        {
            return table.CutOffHotValue.HasContent();
        }

        /// <summary>
        /// True when either the warm or the hot cut-off value has content.
        /// </summary>
        internal bool HasAnyKeyNameItem(ReplicationTable table)
        {
            return table.CutOffWarmValue.HasContent() || table.CutOffHotValue.HasContent();
        }

        internal bool IsDirtyTable(ReplicationTable table)
        {
            return table.GetTableCreation() != TableCreation.ExpectExisting;
        }

        internal bool IsTrackedTable(ReplicationTable table)
        {
            return table.IsSelected();
        }

        /// <summary>
        /// Databases that do not implement IExportDatabase are never exported.
        /// </summary>
        internal bool ShouldExportDatabaseItem(IDatabase database)
        {
            return database is IExportDatabase exportDatabase && exportDatabase.ShouldExport;
        }

        internal QualifiedName GetExplicitTableName(ReplicationTable table)
        {
            return table.GetTargetName();
        }

        internal string GetDatabaseAliasText(IDatabase database)
        {
            return database.Name.DatabaseAlias;
        }

        internal bool IsTrackedLoadedTable(ReplicationTable table)
        {
            // A table with no progress counters counts as not loaded rather than throwing.
            return table.IsSelected() && (table.GetProgressCounters()?.IsSuccessful() ?? false);
        }

        internal bool IsCreatedLoadedTable(ReplicationTable table)
        {
            // Requires the table to be dirty and its progress counters to report loaded.
            return table.GetTableCreation() != TableCreation.ExpectExisting && table.GetProgressCounters().IsSuccessful();
        }

        internal bool IsNotPrimaryUniqueIndex(IndexDefinition index)
        {
            return !index.Type.IsPrimaryAndUnique();
        }

        /// <summary>
        /// Only plain indexes qualify, and among them clustered and full-text ones are left out;
        /// every other index type returns false.
        /// </summary>
        internal bool IsSupportedIndexItem((ReplicationTable, IndexDefinition) item)
        {
            if (item.Item2.Type == IndexType.Index)
            {
                var subType = item.Item2.SubType;
                return subType != IndexSubType.Clustered && subType != IndexSubType.FullText;
            }
            return false;
        }

        internal bool IsNotClusteredItem((ReplicationTable, IndexDefinition) item)
        {
            return item.Item2.SubType != IndexSubType.Clustered;
        }

        internal bool IsSubTypeFourItem((ReplicationTable, IndexDefinition) item)
        {
            // True only for spatial indexes.
            return item.Item2.SubType == IndexSubType.Spatial;
        }

        internal IndexType GetIndexTypeItem((ReplicationTable, IndexDefinition) item)
        {
            return item.Item2.Type;
        }

        internal IndexSubType GetIndexSubTypeItem((ReplicationTable, IndexDefinition) item)
        {
            return item.Item2.SubType;
        }

        internal string GetIndexTargetNameItem((ReplicationTable, IndexDefinition) item)
        {
            return item.Item2.TargetName;
        }

        internal bool IsNullColumnItem(ColumnDefinition column)
        {
            return column == null;
        }

        internal bool IsBlankNameText(string name)
        {
            return name.IsNullOrWhiteSpace();
        }

        internal string GetIndexColumnNameText(IndexDefinition.IndexColumnSpec column)
        {
            return column.Name;
        }

        internal IndexColumnModel CreateIndexColumnModel(string name)
        {
            return new IndexColumnModel { Name = name };
        }

        /// <summary>
        /// A table counts here when it is to be created and its target name has a parent part.
        /// </summary>
        internal bool IsChildTableItem(ReplicationTable table)
        {
            return table.GetTableCreation() == TableCreation.Recreate && table.GetTargetName().HasParent();
        }

        internal string GetParentOfTableItem(ReplicationTable table)
        {
            return table.GetTargetName().Parent;
        }

        internal IEnumerable<UserDataType> GetUserDataTypesItem(IDatabase database)
        {
            return database.UserDataTypes;
        }

        internal string GetUserDataTypeParentItem(UserDataType dataType)
        {
            return dataType.Name.Parent;
        }

        /// <summary>
        /// Only tables whose creation status is Created are checked, and they qualify if any
        /// selected column is incrementing.
        /// </summary>
        internal bool HasCreatedFlagColumnsItem(ReplicationTable table)
        {
            if (table.GetProgressCounters().GetStatus() == TableCreationStatus.Created)
                return table.GetSelectedColumns().Any(HasDefinedColumn ??= new Func<ColumnDefinition, bool>(Instance.HasColumnFlagItem));
            return false;
        }

        internal bool HasColumnFlagItem(ColumnDefinition column)
        {
            return column.GetIncrementing();
        }

        /// <summary>
        /// Same incrementing-column check, gated on the table being loaded instead of created.
        /// </summary>
        internal bool HasLoadedFlagColumnsItem(ReplicationTable table)
        {
            if (table.GetProgressCounters().IsSuccessful())
                return table.GetSelectedColumns().Any(HasFlagColumn ??= new Func<ColumnDefinition, bool>(Instance.HasFlagColumnItem));
            return false;
        }

        internal bool HasFlagColumnItem(ColumnDefinition column)
        {
            return column.GetIncrementing();
        }

        internal bool IsFlagColumnItem(ColumnDefinition column)
        {
            return column.GetIncrementing();
        }

        internal string GetColumnInfoText(ColumnDefinition column)
        {
            return column.GetDataType();
        }

        internal bool IsNotFailedDroppingItem(ReplicationTable table)
        {
            // Tables to be created qualify unless their creation status is FailedDropping.
            return table.GetTableCreation() == TableCreation.Recreate && table.GetProgressCounters().GetStatus() != TableCreationStatus.FailedDropping;
        }

        internal bool IsMultiRowTableItem(ReplicationTable table)
        {
            // Null and excluded tables are rejected, and so are tables with 0 or 1 partitions,
            // because the count must exceed 1.
            return table != null && table.IsSelected() && table.GetPartitionCount() > 1;
        }

        internal int GetRowCountItem(ReplicationTable table)
        {
            return (int)table.GetTableSettings().Records.GetValueOrDefault();
        }

        internal string GetColumnNameText(ColumnDefinition column)
        {
            return column.GetColumnName();
        }
    }
}
