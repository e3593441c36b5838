/*
 * Plans and queues the target-side work for a run: sliced data-sync requests per table, sequence
 * creation, table creation, and foreign-key creation, plus an optional external check command.
 * Each step builds a WorkItemState, hands it to the owner's EnqueueSourceAndTargetWork, and waits
 * on FinishPendingWorkAsync where later steps depend on the result. ForeignKeyContext carries
 * state across calls: CreatedTables is filled by RegisterCreateTable and read by CanCreateTable.
 * ShouldCreateTables steers UpdateTableStatuses between creating a table and using an existing
 * one. Failures are logged per table through LogInfo or LogFailure, and processing moves on to the
 * next table.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Loader;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using Util;
using Util.Extensions;
using WorkItemType = ReplicationEngine.WorkItems.WorkItemType;
using MetadataSection = ReplicationEngine.WorkItems.Metadata.MetadataSection;

public sealed partial class MetadataLoader
{
	private sealed partial class ComparisonContext
	{
		internal async Task CompareTablesAsync(IEnumerable<ReplicationTable> tables, bool waitForEachItem)
		{
			// A single-worker load engine always forces waiting, so each slice finishes before the
			// next is queued.
			waitForEachItem |= Owner.GetEngine().IsSingleWorkerLoadEngine();

			foreach (var table in tables)
			{
				var group = new ComparisonGroup();
				group.Table = table;

				try
				{
					var sourceDatabase = Owner.GetDatabaseByAlias(group.Table.GetSourceName().DatabaseAlias);
					var columnMapping = new LoaderColumnMappingSet(group.Table.GetNonComputedColumns(), group.Table.GetComputedColumns());
					var columnNames = group.Table.GetSelectedColumnNames().ToArray().Where(columnMapping.ContainsSource).ToArray();

					// Requested columns with no source mapping are dropped and named in an info
					// log; the table is still processed.
					if (columnNames.Length < group.Table.GetSelectedColumnNames().ToArray().Length)
					{
						Owner.LogInfo(group.Table.GetRunId(), ResourceStrings.GetString(-1948794917) + string.Join(ResourceStrings.GetString(-1948796590), group.Table.GetSelectedColumnNames().ToArray().Except(columnNames)) + ResourceStrings.GetString(-1948794892));
					}

					// An empty selection falls back to every mapped source column rather than
					// syncing none.
					if (columnNames.Length == 0) columnNames = columnMapping.GetSourceColumnNames();

					var targetTable = Owner.metaContext.GetTargetDatabase().FindTable(group.Table.GetTargetName());
					var targetColumns = targetTable.Columns.Where(group.IsColumnInTable).ToArray();
					var loadMode = ToLoaderMode(Owner.GetDatabase().OptimalLoadMode(targetColumns.Where(DelegateCache.Instance.IsNotComputed).Select(DelegateCache.Instance.GetColumnDataType2)));

					// A Postgres source whose writable columns include a special type overrides
					// the computed optimal mode with row-by-row loading.
					if (sourceDatabase.Engine.Type.IsPostgresEngine() && group.Table.GetWritableColumns().Any(DelegateCache.Instance.IsSpecialType))
					{
						loadMode = LoadMode.RowByRow;
					}

					// Skipping identical rows keeps only Merge as a bulk mode; any other mode
					// becomes RowByRow.
					if (Owner.replicationOptions.SkipIdenticalRows() && loadMode != LoadMode.Merge)
					{
						loadMode = LoadMode.RowByRow;
					}

					var statistics = CreateTableInfo(group.Table);
					// With Slices above 1, slices are numbered from 1 up to Slices, so Slices = 3
					// gives slices 1, 2 and 3 (sliceCount 4). Otherwise a single slice 0 runs
					// (sliceCount 1).
					statistics.Slice = statistics.Slices > 1 ? 1 : 0;
					var sliceCount = statistics.Slices > 1 ? statistics.Slices + 1 : 1;

					for (var slice = statistics.Slice; slice < sliceCount; slice++)
					{
						// Each request gets the result of Clone on the shared statistics, with
						// this slice's number set on that result.
						var sliceStatistics = ObjectExtensions.Clone(statistics);
						sliceStatistics.Slice = slice;

						var request = new TableLoadRequest
						{
							SourceName = group.Table.GetSourceName(),
							TargetName = group.Table.GetTargetName(),
							CustomComparisonKey = Owner.metaContext.GetTempProjectFile(),
							FilterType = ReplicationRunner.CommandFilterType.All,
							ColumnMappings = columnMapping,
							ComparisonOptions = Options,
							SelectedColumns = columnNames,
							ExcludedColumns = columnNames.Select(columnMapping.GetTargetNameOf).ToArray(),
							KeyColumns = targetTable.Indexes.Where(index => index.IsUnique).Select(index => index.Name).ToArray(),
							LoadMode = loadMode,
							SkipIdentical = Owner.replicationOptions.SkipIdenticalRows(),
							TruncateFirst = Owner.databaseOptions.TruncateBeforeLoad,
							Statistics = sliceStatistics,
							// In simulation both where clauses stay null, so no before-load or
							// after-load SQL is attached.
							SourceWhereClause = Owner.replicationOptions.IsSimulation() ? null : Owner.GetDatabase().SqlToRunBeforeLoad(group.Table.GetTargetName(), group.Table.GetComputedColumns()),
							TargetWhereClause = Owner.replicationOptions.IsSimulation() ? null : Owner.GetDatabase().SqlToRunAfterLoad(group.Table.GetTargetName(), group.Table.GetComputedColumns()),
						};

						var workItem = new WorkItemState();
						workItem.SetWorkItemType(WorkItemType.SynchronizeData);
						workItem.SetTargetPartition(sliceStatistics.IdJobGroup);
						workItem.SetSourceSlice(sliceStatistics.IdRunTable);
						workItem.Connection = Owner.GetPendingBatch();
						workItem.SetSynchronizeInfo(request);

						Owner.EnqueueSourceAndTargetWork(workItem);

						// When waiting is on, all queued work finishes before the next slice is
						// queued, so slices run one at a time.
						if (waitForEachItem) await Owner.FinishPendingWorkAsync();
					}
				}
				catch (Exception e)
				{
					// A failure anywhere in a table's setup is logged against that table, and the
					// loop continues with the next table. Slices already queued for that table
					// stay queued.
					Owner.LogFailure(group.Table.GetRunId(), e.Message + ResourceStrings.GetString(-1948795007), null);
				}
			}
		}
	}

	/// <summary>
	/// Returns Success immediately for a blank file name without starting a process. A non-zero
	/// exit code or a thrown exception becomes a Failure carrying the file name and the exit code
	/// or exception message.
	/// </summary>
	private async Task<ResultTuple> RunValidationCommandAsync(string fileName, bool ignoreFailure)
	{
		var runner = new ExternalProcessRunner();
		runner.FileName = fileName;

		if (runner.FileName.IsNullOrWhiteSpace()) return ResultTuple.Success;

		ResultTuple result;

		try
		{
			// The exit code is reset before running, so a value left from an earlier run cannot be
			// read as this run's result.
			runner.ExitCode = 0;
			// Run is synchronous and is moved onto the thread pool, so the caller can await it.
			await Task.Run(() => runner.Run());

			result = runner.ExitCode != 0
				? ResultTuple.Failure($"{ResourceStrings.GetString(-1948798750)}{ResourceStrings.GetString(-1948798842)}{runner.FileName}{ResourceStrings.GetString(-1948798882)}{runner.ExitCode}{ResourceStrings.GetString(-1948805368)}", ResourceStrings.GetString(-1948798894))
				: ResultTuple.Success;
		}
		catch (Exception e)
		{
			result = ResultTuple.Failure($"{ResourceStrings.GetString(-1948798750)}{ResourceStrings.GetString(-1948798850)}{runner.FileName}{ResourceStrings.GetString(-1948798872)}{Environment.NewLine}{e.Message}{ResourceStrings.GetString(-1948809089)}", ResourceStrings.GetString(-1948798894));
		}

		// Failures are reported to the message dispatcher only while the run is not cancelled, so
		// a cancel does not produce error messages.
		if (result.Failed && !GetCancellationToken().IsCancellationRequested)
		{
			var record = new ExtendedStringRecord();
			record.SetSequenceNumber(GetWorkerId());
			record.Name = result.ErrorMessage;
			messageDispatcher.ForwardVyEvent(record);
		}

		// With ignoreFailure set, the failure is still reported above, but the caller always
		// receives Success.
		return ignoreFailure ? ResultTuple.Success : result;
	}

	/// <summary>
	/// Creates the constraints one at a time, in list order, and awaits each before building the
	/// next. A pair whose foreign-key info comes back null is skipped silently.
	/// </summary>
	private async Task ProcessForeignKeysAsync(List<(ReplicationTable Table, global::ForeignKeyDefinition Definition)> pairs)
	{
		foreach (var (table, definition) in pairs)
		{
			var factory = new ForeignKeyColumnFactory();
			factory.ForeignKey = BuildForeignKeyInfo(table, definition);

			if (factory.ForeignKey == null) continue;

			// One model column is built per parent column of the key, in the order
			// GetParentColumns returns them.
			var columns = factory.ForeignKey.GetParentColumns().Select(factory.CreateForeignKeyColumn).ToImmutableArray();
			var model = new FkModel
			{
				Name = (QualifiedNameModel)factory.ForeignKey.GetChildSchema(),
				Type = Meta.Model.ConstraintType.ForeignKey,
				Columns = columns,
				FkTableName = (QualifiedNameModel)factory.ForeignKey.GetParentSchema(),
				PkTableName = (QualifiedNameModel)factory.ForeignKey.GetChildTable(),
				UpdateAction = factory.ForeignKey.GetOnUpdateAction(),
				DeleteAction = factory.ForeignKey.GetOnDeleteAction()
			};

			await GetDatabase().ConstraintCreate(model);
		}
	}

	/// <summary>
	/// Queues one CreateSequence item for each table with the created-flag columns item, then waits
	/// for all of them. The total count includes tables that are later skipped, and the result is
	/// always Success.
	/// </summary>
	private async Task<ResultTuple> CreateSequencesAsync()
	{
		var tables = GetTables().Where(DelegateCache.Instance.HasCreatedFlagColumnsItem).ToArray();

		messageDispatcher.SetTotalCount(tables.Length);

		foreach (var table in tables)
		{
			var columnName = GetSingleColumnName(table);

			// Without a single column name there is nothing to attach a sequence to, so the table
			// is only logged at info level and no work is queued.
			if (columnName == null)
			{
				LogInfo(table.GetRunId(), $"{ResourceStrings.GetString(-1948798281)}{table.GetTargetName()}{ResourceStrings.GetString(-1948798397)}");
			}
			else
			{
				var workItem = new WorkItemState();
				workItem.SetWorkItemType(WorkItemType.CreateSequence);
				workItem.Connection = GetPendingBatch();
				workItem.SetSourceSlice(table.GetRunId());

				// The sequence reference carries the source name, the target name and the column
				// name for the worker that creates it.
				var sequence = new ObjectReference { Engine = GetEngine().Type };
				sequence.SetSecondaryName(table.GetSourceName());
				sequence.SetPrimaryName(table.GetTargetName());
				sequence.SetDescription(columnName);
				workItem.SetSequenceDefinition(sequence);

				EnqueueSourceAndTargetWork(workItem);
			}
		}

		await FinishPendingWorkAsync();

		return ResultTuple.Success;
	}

	private sealed partial class ForeignKeyContext
	{
		public MetadataLoader Owner;
		/// <summary>
		/// Tables already queued for creation, each with the index it was queued under. It is
		/// appended by RegisterCreateTable and searched by CanCreateTable.
		/// </summary>
		public List<(ReplicationTable Table, int Index)> CreatedTables;
		/// <summary>
		/// When false, UpdateTableStatuses marks tables UseExisting instead of Create.
		/// </summary>
		public bool ShouldCreateTables;

		/// <summary>
		/// Returns true only when the table may be queued for creation. A match already in
		/// CreatedTables at index 0 or 1 marks the table Created and returns false. Otherwise, a
		/// table with no mappings, no selected columns, flagged columns, duplicate mapped names or
		/// blank aliases is logged as a failure and rejected.
		/// </summary>
		internal bool CanCreateTable(ReplicationTable table, int index)
		{
			var matcher = new IndexMatcher();
			matcher.Table = table;
			matcher.IndexOrdinal = index;

			var existing = CreatedTables.FirstOrDefault(matcher.MatchesTableIndex);

			if (existing.Table != null && matcher.IndexOrdinal < 2)
			{
				matcher.Table.GetProgressCounters().SetStatus(TableCreationStatus.Created);
				Owner.LogInfo(matcher.Table.GetRunId(), $"{ResourceStrings.GetString(-1948796882)}{matcher.Table.GetTargetName()}{ResourceStrings.GetString(-1948796454)}{existing.Table.GetSourceName()}{ResourceStrings.GetString(-1948809089)}");
				return false;
			}

			// Later checks overwrite earlier ones, so when several problems exist only the last
			// one found is logged.
			var problem = string.Empty;
			var mappings = matcher.Table.GetColumnMappings();

			if (mappings.Count == 0)
			{
				problem = ResourceStrings.GetString(-1948796440);
			}
			else if (matcher.Table.GetSelectedColumns().Length == 0)
			{
				problem = ResourceStrings.GetString(-1948796527);
			}
			else
			{
				// Selected columns for which IsLoadableColumn returns true are collected by name
				// and reported as a problem.
				var unsupportedColumns = matcher.Table.GetSelectedColumns().Where(IsLoadableColumn).Select(DelegateCache.Instance.GetColumnNameText).ToArray();

				if (unsupportedColumns.Length != 0)
				{
					problem = ResourceStrings.GetString(-1948796485) + string.Join(ResourceStrings.GetString(-1948796590), unsupportedColumns) + ResourceStrings.GetString(-1948808330);
				}

				// Duplicate detection groups non-empty mapped column names with an ordinal
				// comparer, so names that differ only in case, such as "Id" and "ID", are not
				// treated as duplicates.
				if (mappings.Select(column => new ValueHolder<string>(column.GetColumnName()))
					.Where(DelegateCache.Instance.HasName)
					.GroupBy(holder => holder.GetValue(), DelegateCache.Instance.NameOf, StringComparer.Ordinal)
					.Any(DelegateCache.Instance.HasDuplicates))
				{
					problem = ResourceStrings.GetString(-1948796603);
				}

				var blankColumns = matcher.Table.GetSelectedColumns().Where(DelegateCache.Instance.HasBlankAlias).Select(DelegateCache.Instance.GetColumnKey).ToArray();

				if (blankColumns.Length != 0)
				{
					problem = ResourceStrings.GetString(-1948796647) + string.Join(ResourceStrings.GetString(-1948796590), blankColumns) + ResourceStrings.GetString(-1948808330);
				}
			}

			if (problem.HasContent())
			{
				Owner.LogFailure(matcher.Table.GetRunId(), $"{ResourceStrings.GetString(-1948796640)}{matcher.Table.GetSourceName()}{ResourceStrings.GetString(-1948795189)}{problem}{ResourceStrings.GetString(-1948809089)}", null);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns true when the target column or its data type is missing or unknown. When
		/// computed columns are skipped, such a column returns false if it is computed. A column
		/// with a known data type always returns false.
		/// </summary>
		internal bool IsLoadableColumn(ColumnDefinition column)
		{
			if (column.TargetColumn2?.DataType?.IsUnknown ?? true)
			{
				if (!Owner.replicationOptions.GetComputedColumnsEnabled())
				{
					return !(column.TargetColumn2?.IsComputed ?? false);
				}

				return true;
			}

			return false;
		}

		/// <summary>
		/// Queues the create-table item, then records the table in CreatedTables so that later
		/// CanCreateTable calls can see it.
		/// </summary>
		internal void RegisterCreateTable(ReplicationTable table, int index)
		{
			var pair = new NameOwnerPair();
			pair.Owner = table;
			// Index 0 keeps the target name. Index 1 or higher appends a suffix resource string
			// followed by the index, so index 2 yields the target name plus that suffix and "2".
			pair.Name = index >= 1
				? pair.Owner.GetTargetName().NameAppend($"{ResourceStrings.GetString(-1948795140)}{index}")
				: pair.Owner.GetTargetName();

			var workItem = new WorkItemState();
			workItem.SetWorkItemType(WorkItemType.CreateTable);
			workItem.Connection = Owner.GetPendingBatch();
			workItem.SetSourceSlice(pair.Owner.GetRunId());
			workItem.SetTableDefinition(BuildCreateTableCommand(ref pair));

			Owner.EnqueueSourceAndTargetWork(workItem);
			CreatedTables.Add((pair.Owner, index));

			// In simulation the target name is added to the database's table set, so later lookups
			// find it even though nothing is created.
			if (Owner.replicationOptions.IsSimulation())
			{
				Owner.GetDatabase().GetOrAddTable(pair.Owner.GetTargetName());
			}
		}

		/// <summary>
		/// Builds one of two definition shapes. A file-streaming database gets an InitializeFile
		/// definition listing loader columns, with the extra DDL as the storage condition. Any
		/// other database gets an Sql definition with schemas, aliases, info rows and per-column
		/// comment SQL.
		/// </summary>
		internal DiffTableDefinition BuildCreateTableCommand(ref NameOwnerPair pair)
		{
			if (Owner.GetDatabase().UsesFileStreaming)
			{
				var fileDefinition = new DiffTableDefinition();
				fileDefinition.SetCreateType(CreateTableType.InitializeFile);
				fileDefinition.SetSourceName(pair.Owner.GetSourceName());
				fileDefinition.SetTargetName(pair.Name);
				fileDefinition.SetLoaderColumns(pair.Owner.GetSelectedColumns()
					.Select(DelegateCache.Instance.GetTableColumn2)
					.Select(column => new LoaderColumnInfo(column))
					.ToArray());

				var fileRelation = new RelationSpec();
				fileRelation.SetSourceName(pair.Owner.GetSourceName());
				fileRelation.SetTargetName(pair.Name);
				fileRelation.SetCondition(pair.Owner.GetExtraDdl());
				fileDefinition.SetStorage(fileRelation);

				return fileDefinition;
			}

			var columnSets = new List<FileNameSet>();

			// Only columns with an output name get a name, data type and comment-SQL entry; the
			// others are left out of the storage column list.
			foreach (var column in pair.Owner.GetSelectedColumns().Where(DelegateCache.Instance.HasOutputName))
			{
				var columnSet = new FileNameSet();
				columnSet.SetName(column.GetColumnName());
				columnSet.SetPrefix(column.GetDataType());
				columnSet.SetSuffix(Owner.GetDatabase().ColumnCommentSql(pair.Name, column.GetDataType(), column.GetComment()));
				columnSets.Add(columnSet);
			}

			// Table comment SQL is generated only when the table has extra DDL text; otherwise the
			// relation condition is null.
			var tableComment = pair.Owner.GetExtraDdl().HasContent() ? Owner.GetDatabase().TableCommentSql(pair.Name, pair.Owner.GetExtraDdl()) : null;

			var sqlDefinition = new DiffTableDefinition { ColumnTuples = pair.Owner.InfoRows.ToArray() };
			sqlDefinition.SetCreateType(CreateTableType.Sql);
			sqlDefinition.SetSourceName(pair.Owner.GetSourceName());
			sqlDefinition.SetTargetName(pair.Name);
			sqlDefinition.SetSourceSchema(pair.Owner.GetSourceSchema(Owner.GetDatabase(), pair.Name));
			sqlDefinition.SetTargetSchema(pair.Owner.GetTargetSchema());
			sqlDefinition.SetSourceAlias(pair.Owner.GetSourceAlias());
			sqlDefinition.SetTargetAlias(pair.Owner.GeneratedDdl);

			var relation = new RelationSpec();
			relation.SetSourceName(pair.Owner.GetSourceName());
			relation.SetTargetName(pair.Name);
			relation.SetCondition(tableComment);
			relation.SetColumns(columnSets.ToArray());
			sqlDefinition.SetStorage(relation);

			return sqlDefinition;
		}

		/// <summary>
		/// Returns an already completed task when no target tables can be read or created: in
		/// simulation, when the database does not support table creation, or when the engine is
		/// archival. Otherwise it queues a metadata read of the table-name section and returns the
		/// wait for it.
		/// </summary>
		internal Task RequestTableNames()
		{
			if (Owner.replicationOptions.IsSimulation() || !Owner.GetDatabase().SupportsTableCreation || Owner.GetEngine().IsArchival())
			{
				return Task.CompletedTask;
			}

			var workItem = new WorkItemState();
			workItem.SetWorkItemType(WorkItemType.ReadMetadata);

			var section = new SectionReference();
			section.SetIsFlagged(true);
			section.SetSection(MetadataSection.TableNames);
			workItem.SetMetadataReadInfo(section);

			Owner.EnqueueSourceAndTargetWork(workItem);

			return Owner.FinishPendingWorkAsync();
		}

		/// <summary>
		/// Assigns each reusable table a creation status and logs a failure for every table whose
		/// resulting state is not ready.
		/// </summary>
		internal void UpdateTableStatuses()
		{
			foreach (var table in Owner.GetTables().Where(DelegateCache.Instance.IsTableReusable))
			{
				// On cancellation the method returns at once, leaving the remaining tables with
				// their previous status.
				if (Owner.GetCancellationToken().IsCancellationRequested) return;

				var existingTable = Owner.GetDatabase().FindTable(table.GetTargetName());
				var state = table.GetProgressCounters();
				var skipCreation = table.ShouldSkipTableCreation(Owner.metaContext.GetProjectType(), Owner.replicationOptions);

				if (skipCreation)
				{
					// A skipped table is plain Skipped when its absence does not matter: in
					// simulation, when the target already exists, when the database does not
					// support table creation, or when the engine is archival. Otherwise it is
					// SkippedMissing.
					state.SetStatus(Owner.replicationOptions.IsSimulation() || existingTable is not null || !Owner.GetDatabase().SupportsTableCreation || Owner.GetEngine().IsArchival()
						? TableCreationStatus.Skipped
						: TableCreationStatus.SkippedMissing);
				}
				else
				{
					// Any of these conditions means no table is created, and the existing one is
					// used: simulation, no table-creation support, an archival engine, creation
					// turned off, or a target that already exists.
					state.SetStatus(Owner.replicationOptions.IsSimulation() || !Owner.GetDatabase().SupportsTableCreation || Owner.GetEngine().IsArchival() || !ShouldCreateTables || existingTable is not null
						? TableCreationStatus.UsedExisting
						: TableCreationStatus.Create);
				}

				if (!state.IsTableReady())
				{
					string message;

					// The failure message names the target table, except for a skipped table whose
					// target name is null or empty, where the source name is used instead.
					if (!skipCreation)
					{
						message = $"{ResourceStrings.GetString(-1948795149)}{table.GetTargetName()}{ResourceStrings.GetString(-1948795167)}";
					}
					else if (table.GetTargetName()?.IsEmpty() ?? true)
					{
						message = $"{ResourceStrings.GetString(-1948795254)}{table.GetSourceName()}{ResourceStrings.GetString(-1948805368)}";
					}
					else
					{
						message = $"{ResourceStrings.GetString(-1948795316)}{table.GetTargetName()}{ResourceStrings.GetString(-1948805368)}";
					}

					Owner.LogFailure(table.GetRunId(), message, null);
				}
			}
		}
	}
}
