/*
 * Plans the table side of a replication run. PrepareTablesAsync chooses tables from explicit
 * names, a selection mode or, on recovery, the pending work items, then gives them consecutive run
 * ids and registers them. CreateTablesAsync processes each uncreated table once, and each
 * partitioned table once per partition, then waits for the queue to drain and updates statuses.
 * SyncContext.LoadAsync queues one synchronization work item per table slice, with its load mode,
 * column mappings and pre/post-load SQL. The nested classes hold state captured by LINQ
 * predicates, and per-table failures are reported by run id instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

public sealed partial class ReplicationPlanner
{
	#region Methods

	/// <summary>
	/// Always returns ResultTuple.Success; if the primary engine cannot create tables, only the
	/// status update runs.
	/// </summary>
	private async Task<ResultTuple> CreateTablesAsync()
	{
		var context = new TableCreationContext();
		context.Owner = this;
		context.CanCreateTables = GetPrimaryDatabase().Engine.CanCreateTables;
		context.CreatedTables = new List<(TableReplicationConfig, int)>();

		if (context.CanCreateTables)
		{
			// Candidates are tables whose TableCreation is still default, except those whose
			// creation status is FailedDropping.
			TableReplicationConfig[] tables = GetTables()
				.Where(table => table.TableCreation == default && table.Status.TableStatus() != TableCreationStatus.FailedDropping)
				.ToArray();
			TableReplicationConfig[] partitionedTables = GetTables()
				.Where(DelegateCache.Instance.HasRemainingColumns)
				.ToArray();

			// Progress total is one step per candidate plus the CountColumns value of each
			// partitioned table; e.g. 3 candidates and two partitioned tables counting 2 and 4
			// give 9 steps.
			int steps = tables.Length + partitionedTables.Sum(DelegateCache.Instance.CountColumns);
			Notifier.SetCounter(steps);

			foreach (TableReplicationConfig table in tables)
			{
				// Partition 0 stands for the whole table; the per-partition loop below starts at
				// 1.
				await context.ProcessTableAsync(table, 0);
			}

			foreach (TableReplicationConfig table in partitionedTables)
			{
				for (int partition = 1; partition <= table.GetPartitionCount(); partition++)
				{
					await context.ProcessTableAsync(table, partition);
				}
			}

			// Creation work is queued, so the queue must be idle before table names are read back.
			await WaitForIdleAsync();

			if (GetEngine().Type == EngineType.Snowflake)
			{
				// For this engine type only, a five-second pause that the run's token can cancel
				// comes before names are requested.
				await Task.Delay(5000, GetCancellationToken());
			}

			await context.RequestTableNames();
		}

		// Runs on both paths, so statuses are updated even when creation was skipped.
		context.UpdateTableStatuses();
		return ResultTuple.Success;
	}

	internal async Task PrepareTablesAsync(bool attachAll, QualifiedName[] names, TableSelection selection)
	{
		var context = new TableRunContext();
		context.Owner = this;

		if (attachAll)
		{
			// Every catalog table has its comparison keys resolved against the table found in its
			// own database, before any filtering.
			Catalog.GetTables().ForEach(context.AttachTarget);
		}

		if (names != null && names.Length != 0)
		{
			// Names with content are looked up directly, and any that fail IsMappingPresent are
			// dropped.
			IEnumerable<TableReplicationConfig> namedTables = names
				.Where(name => name.Name.HasContent())
				.Select<QualifiedName, TableReplicationConfig>(Catalog.FindTable)
				.Where(DelegateCache.Instance.IsMappingPresent);
			// Names passing IsUnnamedWithParent expand to every table under the parent from
			// GetParent, so one name can select a whole schema.
			IEnumerable<TableReplicationConfig> schemaTables = names
				.Where(DelegateCache.Instance.IsUnnamedWithParent)
				.Select<QualifiedName, string>(DelegateCache.Instance.GetParent)
				.SelectMany<string, TableReplicationConfig>(Catalog.GetTablesBySchema);
			// A table reached both by name and through its schema is kept once, deduplicated by
			// table name.
			SetTables(namedTables.Union(schemaTables)
				.DistinctBy<TableReplicationConfig, QualifiedName>(DelegateCache.Instance.GetTableName)
				.ToArray());
			ReadOnlySpanExtensions.ForEach<TableReplicationConfig>(GetTables(), DelegateCache.Instance.SelectTable);
		}
		else
		{
			// The switch has no default arm, so a value outside these four throws at run time.
			TableReplicationConfig[] tables = selection switch
			{
				TableSelection.None => Array.Empty<TableReplicationConfig>(),
				TableSelection.All => Catalog.GetTables().ToArray(),
				TableSelection.Selected => Catalog.SelectedTables.ToArray(),
				TableSelection.Unselected => Catalog.GetUnselectedTables().ToArray(),
			};
			SetTables(tables);
		}

		context.Items = Array.Empty<WorkItem2>();
		if (GetOperation() == ReplicationOperation.Recovery)
		{
			// The returned items decide which catalog tables stay in a recovery run.
			IEnumerable<WorkItem2> pendingItems = await Notifier.GetItemsAsync(Array.Empty<WorkItemType>());
			context.Items = pendingItems.ToArray();
			SetTables(Catalog.GetTables().Where(context.IsInItems).ToArray());
		}

		// Run ids follow the order of GetTables from 0, so three tables get 0, 1 and 2.
		context.RunId = 0;
		ReadOnlySpanExtensions.ForEach<TableReplicationConfig>(GetTables(), context.AssignRunId);

		ReplicationOperation operation = GetOperation();
		if (operation != ReplicationOperation.FetchDdl && operation != ReplicationOperation.MetadataFetch)
		{
			await Notifier.ApplyTablesAsync(GetTables());
		}

		// Each pending item takes as target id the retry count, equal to the run id, of the first
		// matching table; an item with no match keeps its own.
		foreach (WorkItem2 item in context.Items)
		{
			var filter = new TableNameFilter();
			filter.WorkItem = item;
			int? retryCount = GetTables().FirstOrDefault(filter.MatchesTable)?.GetRetryCount();
			if (retryCount.HasValue)
			{
				filter.WorkItem.SetTargetId(retryCount.Value);
			}
		}
	}

	#endregion

	/// <summary>
	/// Shared state for the callbacks of PrepareTablesAsync: the planner, the pending recovery
	/// items and the next run id to hand out.
	/// </summary>
	private sealed class TableRunContext
	{
		public ReplicationPlanner Owner;
		public WorkItem2[] Items;
		public int RunId;

		internal void AttachTarget(TableReplicationConfig table)
		{
			table.ResolveComparisonKeys(Owner.GetTableDatabase(table).FindTable(table.Name));
		}

		internal bool IsInItems(TableReplicationConfig table)
		{
			var match = new TableMatch();
			match.Target = table;
			return Items.Any(match.MatchesName);
		}

		internal void AssignRunId(TableReplicationConfig table)
		{
			table.PrepareForOperation(Owner.Catalog.Type, Owner.GetOperation(), Owner.Options);
			// The retry count, the status run table and both stats objects all get the same id,
			// which later keys messages and work items.
			table.SetRetryCount(RunId);
			table.Status.TableStatusResult().IdRunTable = RunId;
			table.GetSourceStats().IdRunTable = RunId;
			table.GetTargetStats().IdRunTable = RunId;
			RunId++;
		}
	}

	private sealed class NameMatchFilter
	{
		public IndexDefinition3.ColumnSpec Target;

		internal bool MatchesName(CustomizedColumn column)
		{
			return column.Name == Target.Name;
		}
	}

	private sealed class ExistingNamesState
	{
		public HashSet<QualifiedName> Names;

		internal bool IsSelectedIndex(TableIndexInfo index)
		{
			return Names.Contains(index.TableName);
		}

		internal bool IsSelectedForeignKey(TableFkInfo foreignKey)
		{
			// A foreign key counts only when both its own table and the table it references are in
			// the set.
			return Names.Contains(foreignKey.TableName) && Names.Contains(foreignKey.ForeignTableName);
		}
	}

	private sealed class SyncContext
	{
		public ReplicationPlanner Owner;
		public DataComparisonOptions Options;

		/// <summary>
		/// An exception for one table is reported against its retry count, and the loop moves on to
		/// the next table.
		/// </summary>
		internal async Task LoadAsync(IEnumerable<TableReplicationConfig> tables, bool singleWorker)
		{
			// The engine can force single-worker mode whatever the caller passed.
			singleWorker |= Owner.GetEngine().IsSingleWorkerLoadEngine();

			foreach (TableReplicationConfig table in tables)
			{
				var filter = new ColumnFilter();
				filter.Table = table;
				try
				{
					IDatabase sourceDatabase = Owner.Catalog.GetDatabase(filter.Table.Name.DatabaseAlias);
					var mapping = new LoaderColumnMappingSet(filter.Table.GetSourceTableColumns(), filter.Table.GetTargetTableColumns());
					// Comparison-key columns absent from the source mapping are dropped and
					// reported; if none remain, all mapped source columns are used.
					string[] sourceColumns = filter.Table.GetComparisonKey().Where(mapping.ContainsSource).ToArray();
					if (sourceColumns.Length < filter.Table.GetComparisonKey().Length)
					{
						Owner.ReportMessage(filter.Table.GetRetryCount(),
							StringResources.GetString(-1029292540)
							+ string.Join(StringResources.GetString(-1029272992), filter.Table.GetComparisonKey().Except(sourceColumns))
							+ StringResources.GetString(-1029292505));
					}
					if (sourceColumns.Length == 0)
					{
						sourceColumns = mapping.GetSourceColumnNames();
					}

					Table targetTable = Owner.Catalog.GetPrimaryDatabase().FindTable(filter.Table.TargetName);
					TableColumn[] targetColumns = targetTable.Columns.Where(filter.ContainsColumn).ToArray();
					// The load mode starts as the target's optimal choice for the data types of
					// the stored target columns that pass the table's filter.
					LoadMode loadMode = Owner.GetPrimaryDatabase().OptimalLoadMode(targetColumns
						.Where(DelegateCache.Instance.IsStoredColumn)
						.Select<TableColumn, ColumnDataType>(DelegateCache.Instance.GetColumnDataType));

					if (sourceDatabase.Engine.Type.IsPostgresEngine())
					{
						// Any active array column on such a source forces Insert.
						if (filter.Table.GetActiveColumns().Any(column => column.OriginalColumn.DataType.ColumnType == ColumnType.ARRAY))
						{
							loadMode = LoadMode.Insert;
						}
					}
					// Truncate-before-load keeps Native mode but turns any other mode into Insert.
					if (Owner.Options.TruncateBeforeLoad() && loadMode != LoadMode.Native)
					{
						loadMode = LoadMode.Insert;
					}

					TableStats stats = BuildTableStats(filter.Table);
					// With more than one slice, slices run 1 to Slices; otherwise one pass uses
					// slice 0. E.g. Slices 3 gives 1, 2 and 3, and Slices 1 gives only 0.
					int firstSlice = stats.Slices > 1 ? 1 : 0;
					stats.Slice = firstSlice;
					int sliceEnd = stats.Slices > 1 ? stats.Slices + 1 : 1;

					for (int slice = firstSlice; slice < sliceEnd; slice++)
					{
						// Each work item gets its own stats copy, so setting Slice leaves the
						// other slices unchanged.
						TableStats sliceStats = ObjectExtensions.Clone(stats);
						sliceStats.Slice = slice;

						var loadOptions = new TableLoadOptions
						{
							SourceName = filter.Table.Name,
							TargetName = filter.Table.TargetName,
							ConfigName = Owner.Catalog.ResolveName(),
							ColumnMappings = mapping,
							ComparisonOptions = Options,
							SelectedColumns = sourceColumns,
							ExcludedColumns = sourceColumns.Select<string, string>(mapping.GetTargetNameOf).ToArray(),
							ExtraColumns = targetTable.Indexes
								.Where(DelegateCache.Instance.IsUniqueIndex)
								.Select<Meta.Model.Index, string>(DelegateCache.Instance.GetIndexName)
								.ToArray(),
							LoadMode = loadMode,
							Policy = sliceStats,
							DiffPath = Owner.Catalog.GetProjectTempFile(),
							// SkipLoadScripts leaves both the pre-load and the post-load SQL unset.
							StagingTable = Owner.Options.SkipLoadScripts()
								? null
								: Owner.GetPrimaryDatabase().SqlToRunBeforeLoad(filter.Table.TargetName, filter.Table.GetTargetTableColumns()),
							ErrorTable = Owner.Options.SkipLoadScripts()
								? null
								: Owner.GetPrimaryDatabase().SqlToRunAfterLoad(filter.Table.TargetName, filter.Table.GetTargetTableColumns())
						};
						loadOptions.SetCommandFilter(CommandFilters.CommandFilterType.All);
						loadOptions.SetClearBeforeLoad(Owner.Options.TruncateBeforeLoad());
						loadOptions.SetUseBulkCopy(Owner.Plan.IsTrial);

						var workItem = new WorkItem2 { Type = WorkItemType.SynchronizeData };
						workItem.SetSourceId(sliceStats.IdJobGroup);
						workItem.SetTargetId(sliceStats.IdRunTable);
						workItem.Context = Owner.GetStorage();
						workItem.SetSynchronization(loadOptions);
						Owner.EnqueueSourceTarget(workItem);

						// In single-worker mode, each slice waits for an idle queue before the
						// next one is queued.
						if (singleWorker)
						{
							await Owner.WaitForIdleAsync();
						}
					}
				}
				catch (Exception exception)
				{
					Owner.ReportError(filter.Table.GetRetryCount(), exception.Message + StringResources.GetString(-1029292430), null);
				}
			}
		}
	}

	private sealed class ColumnContext
	{
		public TableColumn Column;

		internal bool HasSourceColumn(ColumnMapping mapping)
		{
			return mapping.SourceColumns.Contains(Column.Name);
		}
	}
}
