/*
 * Turns loaded table metadata into objects on the target. CreateTables builds every selected table
 * first in a temporary intermediate database, then restores the captured table state and builds
 * the real tables. CreateIndices renders index statements for tables that were created and loaded.
 * Both methods report progress through messageDispatcher and read the shared replicationOptions.
 * CreateTables overrides three global options and several table flags for the staging pass, then
 * puts them back so the real pass runs with the user's settings. Index work is queued and awaited
 * through FinishPendingWorkAsync, except on archival engines.
 */
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Import;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using Util.Options.Model;
using Helper = Util.Helper;

public sealed partial class MetadataLoader {
	/// <summary>
	/// Collects eligible indexes from all tables and orders them, then renders each into create
	/// statements and creates, hands off or queues it; every path that completes returns Success.
	/// </summary>
	private async Task<ResultTuple> CreateIndices() {
		// File-streamed targets get no indexes here unless the engine is archival.
		if (GetDatabase().UsesFileStreaming && !GetEngine().IsArchival()) {
			return ResultTuple.Success;
		}

		var indices = new List<(ReplicationTable table, IndexDefinition index)>();
		foreach (var table in GetTables().Where(DelegateCache.Instance.IsCreatedLoadedTable)) {
			var engineType = GetEngine().Type;
			// Netezza, Snowflake and Vertica targets drop primary and unique indexes; the
			// per-engine filters below then apply to SQL Server and Synapse.
			bool skipPrimaryAndUnique = engineType == EngineType.Netezza || engineType == EngineType.Snowflake;

			var tableIndices = skipPrimaryAndUnique || GetEngine().Type.IsVerticaEngine()
								   ? table.GetIndexes().Where(DelegateCache.Instance.IsNotPrimaryUniqueIndex).Select(index => (table, index))
								   : table.GetIndexes().Select(index => (table, index));

			if (GetEngineType() == EngineType.SQLServer) {
				tableIndices = tableIndices.Where(DelegateCache.Instance.IsSupportedIndexItem);
			}
			else if (GetEngineType() == EngineType.Synapse) {
				tableIndices = tableIndices.Where(DelegateCache.Instance.IsNotClusteredItem);
			}

			indices.AddRange(tableIndices);
		}

		messageDispatcher.ProgressBar_SetRange(indices.Count);

		var targetEngineType = GetEngine().Type;
		// When true, the first non-primary index in the loop waits for all queued work, so the
		// indexes queued before it are finished first.
		bool primaryKeysAreFinal = targetEngineType == EngineType.Access || targetEngineType == EngineType.Oracle ||
			indices.Any(DelegateCache.Instance.IsSubTypeFourItem);

		// The sort is by index type descending, then subtype, then target name, and it fixes the
		// queue order that primaryKeysAreFinal depends on.
		var indicesOrdered = indices
								.OrderByDescending(a => a.index.Type)
								.ThenBy(a => a.index.SubType)
								.ThenBy(a => a.index.TargetName);

		// Engines with a single metadata worker wait after every queued index, so at most one
		// index is in flight.
		bool deferPrimaryKey = GetEngine().IsSingleWorkerMetaIndexEngine();

		foreach (var (locTab, locInd) in indicesOrdered) {
			var tableDatabase = GetDatabaseForTable(locTab);
			var quotedName    = GetDatabase().ApplyCasing(locInd.TargetName, tableDatabase.IsCaseSensitiveIdentifier(locInd.Name), replicationOptions.GetCasingMode());

			locInd.CustomizedTargetColumns = locInd.CustomizedTargetColumns.Select(spec => ApplyDatabaseCasing(spec, tableDatabase)).ToArray();

			// An index naming a customized column that is not among the table's selected columns
			// is logged and skipped.
			if (locInd.CustomizedColumns
					  .Select(spec => locTab.GetSelectedColumns().FirstOrDefault(column => MatchesName(column, spec)))
					  .Any(column => column is null)) {
				string columnList = locInd.CustomizedColumns == null ? null : Helper.CommaSeparatedArray(locInd.CustomizedColumns);
				Helper.DebugLog(ResourceStrings.GetString(-1948798262),
								$"{ResourceStrings.GetString(-1948798210)}{locInd.Name}{ResourceStrings.GetString(-1948795075)}{locTab.GetSourceName()}{ResourceStrings.GetString(-1948798235)}{columnList}{ResourceStrings.GetString(-1948798274)}",
								null);
				continue;
			}

			var indSqlCreates = new List<string>();
			string createSql  = null;
			// Walks from the full column list down to none, dropping the last column on each pass.
			// With columns A,B,C it tries A,B,C, then A,B, then A, then empty. It keeps every
			// non-empty statement, plus an ANSI variant when that differs from the first stored
			// statement.
			for (var tgtInds = locInd.ToIndexColumns();; tgtInds = tgtInds[..^1]) {
				createSql = GetDatabase().IndexSql(locTab.GetTargetName(), quotedName, tgtInds, locInd.Type, locInd.SubType);
				if (createSql.HasContent()) {
					indSqlCreates.Add(createSql);
					createSql = GetDatabase().AnsiCompatibleIndexSql(locTab.GetTargetName(), quotedName, tgtInds, locInd.Type);
					if (createSql.HasContent() && createSql != indSqlCreates[0]) {
						indSqlCreates.Add(createSql);
					}
				}

				// The check comes after the body, so the empty column list is still rendered once
				// before the loop ends.
				if (tgtInds.Length == 0) break;
			}

			// Non-primary SQL Server indexes go to the dispatcher with the first stored statement,
			// that of the longest column list, and never reach the queue below.
			if (GetEngineType() == EngineType.SQLServer && !locInd.Type.IsPrimary()) {
				var descriptor = new TableDescriptor();
				descriptor.SetTableName(locTab.GetSourceName());
				descriptor.Alias = indSqlCreates.FirstOrDefault();
				messageDispatcher.AddSpIndex(descriptor);

				continue;
			}

			// Nothing usable was rendered, so no work item is made for this index.
			if (indSqlCreates.Count == 0 || indSqlCreates.All(DelegateCache.Instance.IsBlankNameText)) {
				continue;
			}

			// The statement list goes into Columns and the index target name into Filter; the
			// archival branch reads them back through the matching getters.
			var indexDefinition = new IndexDefinition2();
			indexDefinition.SetIndexName(locTab.GetSourceName());
			indexDefinition.SetTableName(locTab.GetTargetName());
			indexDefinition.SetFilter(locInd.TargetName);
			indexDefinition.SetColumns(indSqlCreates.ToArray());
			indexDefinition.SetIncludedColumns(locInd.CustomizedTargetColumns.Select(DelegateCache.Instance.GetIndexColumnNameText).ToArray());
			indexDefinition.SetIndexType(locInd.Type);

			// Archival engines create the index at once and await it, bypassing the queue and the
			// primary-key wait.
			if (GetEngine().IsArchival()) {
				var indexModel = new IndexModel {
					Name      = indexDefinition.GetFilter(),
					TableName = (QualifiedNameModel)indexDefinition.GetTableName(),
					Type      = indexDefinition.GetIndexType(),
					Columns   = ImmutableCollectionsMarshal.AsImmutableArray(indexDefinition.GetIncludedColumns().Select(tin => new IndexColumnModel {Name = tin}).ToArray()),
				};
				await GetDatabase().IndexCreate((Meta.Model.Index)indexModel);

				continue;
			}

			var q = new WorkItemState();
			q.SetWorkItemType(WorkItemType.CreateIndex);
			q.Connection = GetPendingBatch();
			q.SetSourceSlice(locTab.GetRunId());
			q.SetIndexDefinition(indexDefinition);

			// the primary keys are finished before the first other index is queued
			if (primaryKeysAreFinal && !locInd.Type.IsPrimary()) {
				primaryKeysAreFinal = false;
				await FinishPendingWorkAsync();
			}

			EnqueueSourceAndTargetWork(q);

			if (deferPrimaryKey) {
				await FinishPendingWorkAsync();
			}
		}

		// Waits for anything still queued, so the method returns only after all index work has
		// finished.
		await FinishPendingWorkAsync();

		return ResultTuple.Success;
	}

	/// <summary>
	/// Builds all exportable tables twice: first in a temporary database with forced options and
	/// state, then in the real target with the captured state restored, creating foreign keys in
	/// between.
	/// </summary>
	private async Task<ResultTuple> CreateTables() {
		IEnumerable<ReplicationTable> tables = GetTablesForTemperature();
		tables = tables.Where(DelegateCache.Instance.HasCopyMode);
		// Tables whose database is an export database that should export are left out.
		tables = tables.Where(t => !(GetDatabaseForTable(t) is IExportDatabase exportDb && exportDb.ShouldExport));

		ReplicationTable[] allTablesExportable = tables.OrderBy(DelegateCache.Instance.GetTableIdentityName).ToArray();

		if (allTablesExportable.Length == 0) {
			return ResultTuple.Success;
		}

		messageDispatcher.ProgressBar_SetRange(allTablesExportable.Length);

		// The charset mode depends on whether any source database declares a non-empty charset
		// that differs from the compared resource value.
		string charSetMode = GetSourceDatabases().Any(a => a.Info.Charset.HasContent() && a.Info.Charset != ResourceStrings.GetString(-1948799177))
								 ? ResourceStrings.GetString(-1948795353)
								 : ResourceStrings.GetString(-1948799177);
		ConnInfo conn    = IDataImporter.Creators[GetEngineType()].GetIntermediateConnInfo(GetDatabase().Info, charSetMode);
		var      tempDb  = MetaAdapter.Creator.NewDatabase(conn);
		tempDb.EngineTypeIntermediate = GetEngineType();
		tempDb.Connect();

		(ReplicationTable Table, QualifiedName Name, bool NeedsSkipping, TableCreationStatus Status, TableCreation Mode, ImmutableArray<ColumnDefinition> Columns)[] tablePlans =
			allTablesExportable.Select(CaptureTableState).ToArray();

		// Records on each source and target column the type its target column will finally have,
		// or the default when the target has no type.
		foreach (var t in allTablesExportable) {
			foreach (var c in t.GetColumnMappings()) {
				var finalType = c.TargetColumn2?.DataType?.ColumnType ?? default;
				if (c.SourceColumn2 != null) {
					c.SourceColumn2.EventualFinalType = finalType;

					if (GetDatabase().UsesFileStreaming) {
						var dataType = c.TargetColumn2?.DataType;
						if (dataType != null && dataType.ColumnType != ColumnType.Unknown) {
							c.SourceColumn2.DataTypeEventual = c.SourceColumn2.DataType;
						}
					}
				}

				if (c.TargetColumn2 != null) {
					c.TargetColumn2.EventualFinalType = finalType;
				}
			}
		}

		// For staging, every table is forced to be recreated and not skipped; the captured plans
		// keep the real values.
		foreach (var plan in tablePlans) {
			plan.Table.SetTableCreation(TableCreation.Recreate);
			plan.Table.SetIsSelected(true);
		}

		foreach (var t in allTablesExportable) {
			t.ColumnMappingsArray = t.GetColumnMappings().ToArray();
		}

		// Saves the user's options, then forces full recreation and full data copying with no
		// imaging folder for the staging run.
		TableCreation opt_tc          = replicationOptions.GetTableCreation();
		DataCopying   opt_icm         = replicationOptions.GetDataCopying();
		string        opt_Imaging_Dst = replicationOptions.GetTempPath();

		replicationOptions.SetTableCreation(TableCreation.Recreate);
		replicationOptions.SetDataCopying(DataCopying.Everything);
		replicationOptions.SetTempPath(string.Empty);

		try {
			try {
				// First pass: all tables are created in the temporary database.
				await ProcessTablesAsync(tempDb, metaContext.GetTables().ToArray(), allTablesExportable, true);

				foreach (var table in allTablesExportable) {
					// First throws if a table or column has no captured plan entry, so the plans must
					// cover every exportable table and its mappings.
					var plannedColumns = tablePlans.First(plan => MatchesKey(plan, table)).Columns;

					foreach (var col in table.GetColumnMappings()) {
						var planned = plannedColumns.First(p => MatchesColumnName(p, col));

						// Synapse targets sanitize the data type with the storage format; other engines
						// keep it unchanged.
						string sanitizedName = GetEngineType().IsSynapseEngine()
												   ? SynapseEngine.SanitizeColumnName(col.GetDataType(), GetDatabase().Info.StorageConnInfo.StorageFormat)
												   : col.GetDataType();

						col.SetDataType(sanitizedName);

						if (col.TargetColumn2 is not null) {
							col.TargetColumn2.Name = sanitizedName;

							// the original column type is still needed after the objects were created
							col.TargetColumn2.EventualFinalType = planned.TargetColumn2?.EventualFinalType ?? 0;
						}
					}
				}
			} finally {
				// Restores the name, progress status, skip flag and creation mode captured before staging.
				foreach (var plan in tablePlans) {
					plan.Table.SetTargetName(plan.Name);
					plan.Table.GetProgressCounters().SetStatus(plan.Status);
					plan.Table.SetIsSelected(!plan.NeedsSkipping);
					plan.Table.SetTableCreation(plan.Mode);
				}

				replicationOptions.SetTableCreation(opt_tc);
				replicationOptions.SetDataCopying(opt_icm);
				replicationOptions.SetTempPath(opt_Imaging_Dst);
			}

			// Foreign keys are created once the options are back to the user's values and before the
			// real tables are built.
			await SyncForeignKeysAsync();

			// Mappings are rebuilt from the captured columns, so the second pass starts from the
			// pre-staging definitions.
			foreach (var plan in tablePlans) {
				plan.Table.ClearColumnMappings();
				foreach (var column in plan.Columns) {
					ApplyColumn(plan, column);
				}
			}

			// Second pass: the same tables are built in the real target database.
			await ProcessTablesAsync(GetDatabase(), metaContext.GetTables().ToArray(), allTablesExportable, true);

			foreach (var plan in tablePlans) {
				RestoreName(plan);
			}
		} finally {
			// The temporary database stays connected until both passes and foreign-key creation are
			// done, or one of them fails.
			tempDb.Disconnect();
		}

		return ResultTuple.Success;
	}
}
