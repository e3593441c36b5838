/*
 * Plans and runs the steps of one replication: each step reads the planner's tables and databases,
 * queues WorkItem2 jobs through EnqueueSourceTarget, and then awaits WaitForIdleAsync so the queue
 * has drained before it returns ResultTuple.Success. Storage is set Hot while where clauses are
 * rewritten and goes back to Cold only after CopyTableData finishes. DatabaseScope shares Planner,
 * Databases and TargetRequest across its methods and counts every queued metadata read in
 * WorkItemCount, which also serves as the progress total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using MetaAdapter.Base.BaseDatabases;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Util;
using Util.Extensions;
using Helper = Meta.Helper;

public sealed partial class ReplicationPlanner
{
	private async Task<ResultTuple> ResolveOrInitializeTables()
	{
		SetTemperature(StorageTemperature.Hot);
		// Each table is reset before the cutoff loop: the active clause becomes the merged source
		// clause and any earlier partition filter is cleared.
		foreach (var t in GetTables())
		{
			t.ActiveWhereClause = t.MergedSourceWhere;
			t.PartitionSourceWhere = null;
		}

		foreach (var table in GetTables().Where(DelegateCache.Instance.HasBothFilters))
		{
			var db = GetTableDatabase(table);
			table.SetStorageTemperature(StorageTemperature.Hot);
			var s = db.Expanded(table.CutOffColumnName);
			// Single quotes are stripped from the hot cutoff value. If the rest parses as a date,
			// it is rendered for the engine type; otherwise it is quoted again as a string
			// literal.
			var defaultValue = table.CutOffHotValue.Trim('\'');
			if (System.DateTime.TryParse(defaultValue, out var sdt))
			{
				defaultValue = Helper.ToSqlDateTimeOracleAware(db.Engine.Type, sdt);
			}
			else
			{
				defaultValue = "'" + defaultValue + "'";
			}

			// The comparison is strict, so rows equal to the cutoff are left out.
			var mdata = s + @" < " + defaultValue; //составляем фильтр для исходных данных
			// The merged clause goes into both PartitionSourceWhere and MergedSourceWhere, while
			// ActiveWhereClause keeps the clause set in the first loop, without the cutoff.
			table.PartitionSourceWhere = Util.Helper.MergeWhereClauses(table.MergedSourceWhere, mdata);
			table.MergedSourceWhere = table.PartitionSourceWhere;
		}

		await WaitForIdleAsync();

		return ResultTuple.Success;
	}

	private async Task<ResultTuple> CopyTableData()
	{
		var migrator = new DataMigrator { Engine = this };
		// Largest tables come first, ordered by Bytes and then by Records. For example, two tables
		// of equal Bytes with 5 and 9 records run with the 9-record table first.
		migrator.Tables = GetTablesToExport()
			.Where(migrator.ShouldCopyData)
			.OrderByDescending(a => a.GetTableOptions().Bytes)
			.ThenByDescending(a => a.GetTableOptions().Records)
			.ToArray();
		// BatchSize is the sum of GetColumnTotal over the chosen tables and also becomes the
		// notifier total.
		migrator.BatchSize = migrator.Tables.Sum(DelegateCache.Instance.GetColumnTotal);
		Notifier.SetCounter(migrator.BatchSize);
		migrator.ForceCopy = CanUseSingleInserts();
		if (migrator.Tables.Any(DelegateCache.Instance.IsExpectingExisting))
		{
			// The tuple is deconstructed remaining first and leading second. The leading group is
			// copied with true and fully awaited before the remaining group starts.
			var (remainingTables, leadingTables) = SplitTablesByDependency(migrator.Tables, GetPrimaryDatabase().FkInfos);
			await migrator.CopyTablesAsync(leadingTables, true);
			await migrator.CopyTablesAsync(remainingTables, false);
		}
		else
		{
			await migrator.CopyTablesAsync(migrator.Tables, false);
		}

		await WaitForIdleAsync();
		// Loading runs only after the queue is idle and is skipped in script-only mode.
		if (!Options.IsScriptOnly())
		{
			await migrator.LoadTablesAsync();
		}

		// After the copy, every table has CopyPendingBuffer applied, and storage then returns to
		// Cold.
		migrator.Tables.ForEach(DelegateCache.Instance.CopyPendingBuffer);
		SetTemperature(StorageTemperature.Cold);
		return ResultTuple.Success;
	}

	private async Task<ResultTuple> CreateOrFetchSchemas()
	{
		var context = new SchemaContext { owner = this };
		// The step returns early when the engine has no schemas or the primary database is not
		// relational.
		if (!GetEngine().SupportsSchemas || !GetPrimaryDatabase().IsRelational) return ResultTuple.Success;
		context.database = Catalog.GetPrimaryDatabase();
		context.tableName = GetDatabases()[0].DefaultSchema;
		var dSchema = GetTables().Where(DelegateCache.Instance.ShouldQualifyTarget).Select(q => q.TargetName.Parent).Distinct();
		// User data type schemas are gathered only when StoreUserDataTypes is on, filtered by
		// IsOtherName and cased by ApplyTableCasing.
		var aSchema = !Options.GetCopyUserTypes()
									? Array.Empty<string>()
									: GetDatabases().SelectMany(a => a.UserDataTypes)
													.Select(a => a.Name.Parent)
													.Where(context.IsOtherName)
													.Select(context.ApplyTableCasing)
													.Distinct();
		// A second Distinct after ResolveSchema removes duplicates that resolving produces, so
		// each missing schema is created once.
		var sArr = dSchema
											.Union(aSchema)
											.Distinct()
											.Select(context.ResolveSchema)
											.Where(context.SchemaMissing)
											.Distinct()
											.ToArray();
		Notifier.SetCounter(sArr.Length);
		foreach (var name in sArr)
		{
			var schema = new SchemaDefinition
			{
				SchemaName = GetPrimaryDatabase().Expanded(name)
			};
			var wi = new WorkItem2
			{
				Type = WorkItemType.CreateSchema,
				Context = GetStorage()
			};
			wi.SetSchema(schema);
			EnqueueSourceTarget(wi);
		}

		await WaitForIdleAsync();
		// In script-only mode the names go straight into the target model and no schema read is
		// queued.
		if (Options.IsScriptOnly())
		{
			context.database.AddSchemas(sArr);
			return ResultTuple.Success;
		}

		// Otherwise the target schemas are read again after creation.
		var request = new MetadataRequest
		{
			IsTarget = true,
			SetsSection = MetadataSection.Schemas
		};
		var read = new WorkItem2
		{
			Type = WorkItemType.ReadMetadata
		};
		read.SetMetadata(request);
		EnqueueSourceTarget(read);
		await WaitForIdleAsync();
		return ResultTuple.Success;
	}

	private async Task<ResultTuple> DropDeferredCreateTables()
	{
		var planner = new ForeignKeyPlanner { owner = this };
		var dt = GetTables().Where(t => t.TableCreation == TableCreation.Recreate).ToArray();
		// With no Recreate tables the step returns before setting any progress total.
		if (dt.IsEmpty()) return ResultTuple.Success;
		Notifier.SetCounter(dt.Length);
		planner.foreignKeys = GetPrimaryDatabase().FkInfos;
		// includeUnmatched is true for the Portable app or the LocalDb (SQL Server database file) engine.
		planner.includeUnmatched = Util.Helper.AppName == AppName.Portable ||
																							GetEngine().Type == EngineType.LocalDb;
		var names = dt.Select(planner.ResolveTargetName)
															.Where(DelegateCache.Instance.HasTargetName)
															.ToArray();
		// done ensures each target name is dropped once across all waves.
		var done = new HashSet<QualifiedName>();
		foreach (var nameSet in BuildDependencyWaves(names, planner.foreignKeys))
		{
			// Cancellation is checked once per wave and once per table; breaking the inner loop
			// still finishes the wave's idle wait.
			if (GetCancellationToken().IsCancellationRequested) break;
			foreach (var (table, name) in nameSet)
			{
				if (GetCancellationToken().IsCancellationRequested) break;
				if (!done.Add(name)) continue;
				planner.QueueDropForeignKeyTable(table, name);
				planner.QueueDropPartitionTables(table, name);
				// Only single-worker meta engines pause after each table, with an idle wait
				// followed by 100 ms.
				if (!GetEngine().IsSingleWorkerMetaEngine()) continue;
				await WaitForIdleAsync(); //wait before table deletion to avoid deadlocks
				await Task.Delay(100);
			}

			await WaitForIdleAsync();
			// Each wave is awaited to idle, and SQL Server adds another 100 ms.
			if (GetEngine().Type != EngineType.SQLServer) continue;
			await Task.Delay(100);
		}

		// SQL Server alone gets a final 5 second pause, unless cancelled.
		if (GetEngine().Type != EngineType.SQLServer) return ResultTuple.Success;
		if (GetCancellationToken().IsCancellationRequested) return ResultTuple.Success;
		await Task.Delay(5000)
							.ConfigureAwait(false);
		return ResultTuple.Success;
	}

	private sealed partial class DatabaseScope
	{
		public ReplicationPlanner Planner;
		public IDatabase[] Databases;
		public MetadataRequest TargetRequest;
		public bool ForceRead;
		/// <summary>
		/// WorkItemCount only grows, once per read queued by EnqueueMetadataRead.
		/// </summary>
		public int WorkItemCount;

		internal Task QueueAllMetadata()
		{
			// Source reads are queued before the target read, and a single idle wait covers both.
			QueueSourceMetadata();
			QueueTargetMetadata();
			return Planner.WaitForIdleAsync();
		}

		internal void QueueSourceMetadata()
		{
			foreach (var source in Databases)
			{
				var cfg = new MetadataRequest
				{
					DatabaseName = source.Name.DatabaseAlias,
					IncludeViews = source.Info.IncludeViews
				};
				EnqueueMetadataRead(cfg, MetadataSection.SourceBasic, null);
			}
		}

		internal void QueueTargetMetadata()
		{
			EnqueueMetadataRead(TargetRequest, MetadataSection.TargetBasic, null);
		}

		internal Task QueueSourceAndTargetMetadata()
		{
			MetadataSection tc;
			foreach (var database in Databases)
			{
				var mc = new MetadataRequest
				{
					DatabaseName = database.Name.DatabaseAlias,
					IncludeViews = database.Info.IncludeViews
				};
				EnqueueMetadataRead(mc, MetadataSection.Source, null);
			}

			// Full target metadata is read when tables are expected to exist already; otherwise
			// only basic metadata is read, since the tables will be created.
			tc = Planner.Options.TableCreation == TableCreation.ExpectExisting
				? MetadataSection.Target
				: MetadataSection.TargetBasic;
			EnqueueMetadataRead(TargetRequest, tc, null);
			return Planner.WaitForIdleAsync();
		}

		internal Task QueueTableMetadata(bool renewMD)
		{
			IDatabase targetDb;
			var names = new HashSet<string>();
			// && binds tighter than ||, so renewMD forces createMd regardless of the other
			// conditions.
			var createMd = renewMD || Planner.Options.TableCreation != TableCreation.ExpectExisting && !Planner.GetPrimaryDatabase().CanReadAllMetadataAtOnce;
			foreach (var source in Planner.GetTables())
			{
				targetDb = Planner.GetDatabaseByAlias(source.Name.DatabaseAlias);
				QueueSingleTableMetadata(source, targetDb, names, renewMD);
				// Single-table target reads are queued only for ExpectExisting tables.
				if (source.TableCreation == TableCreation.ExpectExisting)
					QueueSingleTableTarget(source, targetDb, createMd);
			}

			return Planner.WaitForIdleAsync();
		}

		internal void QueueSingleTableMetadata(TableReplicationConfig source, IDatabase db,
			ISet<string> names, bool recreateMd)
		{
			if (db.CanReadAllMetadataAtOnce && !recreateMd) return;
			// For Excel workbooks only one read is queued per file path; names is shared across the whole
			// loop in QueueTableMetadata.
			if (db.Engine.Type == EngineType.Excel && !names.Add(source.Name.FilePath)) return;
			var p = new MetadataRequest
			{
				DatabaseName = db.Name.DatabaseAlias,
				IncludeViews = db.Info.IncludeViews
			};
			EnqueueMetadataRead(p, MetadataSection.SingleTable, source.Name);
		}

		internal void QueueSingleTableTarget(TableReplicationConfig source, IDatabase db, bool recreateMd)
		{
			// The read is skipped when the primary reads everything at once and no refresh is
			// asked, or whenever the primary is a file database.
			if (Planner.GetPrimaryDatabase().CanReadAllMetadataAtOnce && !recreateMd || Planner.GetPrimaryDatabase() is BaseFileDatabase) return;
			var nameTable = source.TargetName.IsNullOrEmpty()
				? TableReplicationConfig.ResolveTargetName(source.Name, db, Planner.GetPrimaryDatabase(), Planner.Options, true)
				: source.TargetName;

			EnqueueMetadataRead(TargetRequest, MetadataSection.SingleTableTarget, nameTable);
		}

		internal Task EnsureDatabase(IDatabase database)
		{
			return Planner.Catalog.AddDatabaseAndLoadAsync(database.Name.DatabaseAlias, database, false);
		}

		internal void EnqueueMetadataRead(MetadataRequest request, MetadataSection section, QualifiedName tableName)
		{
			// Target-only runs drop source reads, and script-only runs drop target reads.
			if (Planner.Options.ReadsTargetOnly() && !request.IsTarget) return;
			if (Planner.Options.IsScriptOnly() && request.IsTarget) return;
			var workItem = new WorkItem2
			{
				Type = WorkItemType.ReadMetadata
			};
			// The with expression copies the request, so the shared TargetRequest is never
			// changed.
			workItem.SetMetadata(request with { SetsSection = section, TableName = tableName });
			WorkItemCount++;
			Planner.Notifier.SetCounter(WorkItemCount);
			Planner.EnqueueSourceTarget(workItem);
		}
	}
}
