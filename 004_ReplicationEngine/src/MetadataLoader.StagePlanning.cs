/*
 * Plans the preparatory work for a run by queueing approximate table-size requests against the
 * source databases and building the ordered list of progress stages. InitializeTableCountsAsync
 * walks either the mapped tables or the source databases, and each database's
 * ApproximateTableSizesCapability decides whether requests go out per table or as one batch per
 * alias. All queued requests are awaited together at the end. StageBuilder is a helper bound to
 * its MetadataLoader through Owner, and appends to a caller-supplied Stages list, so the order of
 * the Add calls is the order of the stages.
 */
using Meta;
using Meta.Interfaces;
using ReplicationEngine;
using ReplicationEngine.Options;
using Util;
using Util.Extensions;

public sealed partial class MetadataLoader {
    /// <summary>
    /// Returns Success without queueing anything when GetMailerCertCheck is true. Otherwise the
    /// path depends on GetWideInformationSchema: the wide path starts from the mapped tables, and
    /// the other path starts from each source database's capability.
    /// </summary>
    private async Task<ResultTuple> InitializeTableCountsAsync() {
        if (replicationOptions.GetMailerCertCheck()) {
            return ResultTuple.Success;
        }
        // Holds Access file paths, so only one single-table request is queued per file. Non-Access
        // tables never enter this set.
        var tables = new HashSet<string>();
        if (databaseOptions.WideInformationSchema) {
            // Records source aliases that already have a batch, so each alias gets exactly one
            // batch however many tables share it.
            var aliases = new HashSet<string>();
            foreach (var table in GetTables()) {
                var database = GetDatabaseForTable(table);
                var sourceAlias = table.GetSourceName().DatabaseAlias;
                switch (database.ApproximateTableSizesCapability) {
                    case ApproximateTableSizesMode.SingleTable: {
                            // The check is short-circuited, so a non-Access table is never added
                            // to the set and is never skipped here.
                            if (database.Engine.Type == EngineType.Access && !tables.Add(table.GetSourceName().FilePath)) {
                                continue;
                            }
                            EnqueueSourceAndTargetWork(CreateApproximateSizesItem(sourceAlias, new[] { table.GetSourceName() }));
                            break;
                        }
                    case ApproximateTableSizesMode.AllTables:
                        if (aliases.Add(sourceAlias)) {
                            // Gathers every mapped table on the same alias. For example, tables
                            // A.x, A.y and B.z produce two requests: [A.x, A.y] when A.x is
                            // reached and [B.z] when B.z is reached.
                            var tableNames = GetTables().Where(alias => alias.GetSourceName().DatabaseAlias == sourceAlias)
                                .Select(t => t.GetSourceName()).ToArray();
                            EnqueueSourceAndTargetWork(CreateApproximateSizesItem(sourceAlias, tableNames));
                        }
                        break;
                }
            }
        }
        else {
            var databases = GetSourceDatabases();
            foreach (var database in databases) {
                var limits = database.ApproximateTableSizesCapability;
                switch (limits) {
                    case ApproximateTableSizesMode.SingleTable: {
                            QualifiedName[] tableNames;
                            // With GetProceduresEnabled, only tables mapped to this database are
                            // sized. Without it, every table name the database reports is sized.
                            if (replicationOptions.GetProceduresEnabled()) {
                                tableNames = GetTables().Where(alias => alias.GetSourceName().DatabaseAlias == database.Name.DatabaseAlias)
                                    .Select(t => t.GetSourceName()).ToArray();
                            }
                            else {
                                tableNames = database.TableNames.ToArray();
                            }
                            // The job counter is raised by the full array length before the Access
                            // check runs.
                            messageDispatcher.JobsIncrement(tableNames.Length);
                            foreach (var tableName in tableNames) {
                                // Adds the file path on first sight. Later tables from the same
                                // Access file are skipped, so that file gets a single request.
                                if (database.Engine.Type == EngineType.Access) {
                                    if (tables.Contains(tableName.FilePath)) {
                                        continue;
                                    }
                                    tables.Add(tableName.FilePath);
                                }
                                EnqueueSourceAndTargetWork(CreateApproximateSizesItem(database.Name.DatabaseAlias, [tableName]));
                            }
                            break;
                        }
                    case ApproximateTableSizesMode.AllTables: {
                            QualifiedName[] tableNames;
                            if (replicationOptions.GetProceduresEnabled()) {
                                tableNames = GetTables().Where(alias => alias.GetSourceName().DatabaseAlias == database.Name.DatabaseAlias)
                                    .Select(t => t.GetSourceName()).ToArray();
                            }
                            else {
                                // With GetProceduresEnabled off, an empty name array is sent for
                                // the database alias instead of explicit names.
                                tableNames = [];
                            }
                            // With GetProceduresEnabled on, a database that has no mapped tables
                            // queues nothing. With it off, the empty-array request is always
                            // queued.
                            if (!replicationOptions.GetProceduresEnabled() || tableNames.Length > 0) {
                                EnqueueSourceAndTargetWork(CreateApproximateSizesItem(database.Name.DatabaseAlias,
                                    tableNames));
                            }
                            break;
                        }
                }
            }
        }
        // Waits for every request queued above to finish before the method reports Success.
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Owner and Stages must both be set before any method is called. The methods only append to
    /// Stages, so calling them twice duplicates stages.
    /// </summary>
    private sealed class StageBuilder {
        public MetadataLoader Owner;
        public List<ProgressStage> Stages;

        internal bool NeedsColumnFetch(ReplicationTable table) {
            // Returns true both when the database cannot find the table (null) and when its
            // columns have not been fetched yet.
            return Owner.GetDatabaseForTable(table).FindTable(table.GetSourceName())?.ColumnsFetched != true;
        }

        internal bool NeedsSchemaFetch() {
            // Returns false when GetMailerNotify and GetMailerCertCheck are both true. It also
            // returns false for a FetchDdl operation when no target engine is configured.
            return (!Owner.replicationOptions.GetMailerNotify() || !Owner.replicationOptions.GetMailerCertCheck())
                && (Owner.GetOperation() != ReplicationOperation.FetchDdl || Owner.databaseOptions.HasTargetEngine);
        }

        internal void AddDefaultStages() {
            // With no mapped tables the run counts as providers-only, and each conditional below
            // treats that like having a table with a RecordLimit.
            var providersOnly = Owner.GetTables().Length == 0;
            if (!Owner.replicationOptions.GetLogEnabled()) {
                Stages.Add(ProgressStage.TableRecordCount);
            }
            Stages.Add(ProgressStage.Mapping);
            Stages.Add(ProgressStage.Deduplicating);
            Stages.Add(ProgressStage.ConversionPrepare);
            if (Owner.GetTables().Any(table => table.IsSelected()) || providersOnly) {
                // Archival engines never get the schema-creation or table-dropping stages.
                if (!EngineTypeExtensions.IsArchival(Owner.GetEngine())) {
                    if (Owner.GetEngine().SupportsSchemas) {
                        Stages.Add(ProgressStage.CreatingSchemas);
                    }
                    Stages.Add(ProgressStage.DroppingTables);
                }
                if (Owner.replicationOptions.GetUserDataTypesEnabled() && Owner.GetDatabase().SupportsUserDataTypes) {
                    Stages.Add(ProgressStage.CreatingUserDataTypes);
                }
            }
            Stages.Add(ProgressStage.CreatingTables);
            var destination = Owner.GetDatabase();
            if (destination is { SupportsTableCreation: true, IsRelational: true }) {
                if (Owner.GetTables().Any(table => table.IsSelected()) || providersOnly) {
                    Stages.Add(ProgressStage.TruncatingTables);
                }
            }
            // Computed once so the before-load and after-load cleanup stages are always added as a
            // pair around the load stages.
            var doStorageCleanup = !Owner.replicationOptions.GetMailerNotify() &&
                                   ((Owner.GetEngine().CanCleanupStorage && Owner.GetDatabase().Info.UsesStorage) ||
                                    Owner.GetDatabase().Info.UsesStorageExternalBlob);
            if (doStorageCleanup) {
                Stages.Add(ProgressStage.StorageCleanupBeforeLoad);
            }
            if (Owner.GetTables().Any(table => table.IsSelected()) || providersOnly) {
                if (Owner.GetTables().Any(table => table.GetDataCopying() == DataCopying.Delta)) {
                    Stages.Add(ProgressStage.DeltaCopyPreparation);
                }
                // With OnlyWarmTables set, only a CutOffWarm group is added and the plain load
                // group is omitted. Otherwise, a hot or warm group is added only when some table
                // has a cut-off column. For example, a Full table with a cut-off column yields
                // CutOffHot plus its load, then CutOffWarm plus its load, then a plain load.
                if (Owner.GetDatabase().OnlyWarmTables
                    || Owner.GetTables().Any(table =>
                        table.CutOffColumnName.HasContent())) {
                    if (!Owner.GetDatabase().OnlyWarmTables) {
                        if (Owner.GetTables().Any(table => table.GetDataCopying()
                                is DataCopying.Everything or
                                DataCopying.ColdHot
                                or DataCopying.FullHot)) {
                            AddCutOffStages(ProgressStage.CutOffHot);
                        }
                    }
                    if (Owner.GetDatabase().OnlyWarmTables || Owner.GetTables().Any(table =>
                            table.GetDataCopying() == DataCopying.Everything ||
                            table.GetDataCopying() == DataCopying.ColdWarm
                            || table.GetDataCopying() == DataCopying.FullWarm)) {
                        AddCutOffStages(ProgressStage.CutOffWarm);
                    }
                }
                if (!Owner.GetDatabase().OnlyWarmTables) {
                    AddCutOffStages();
                }
            }
            if (doStorageCleanup) {
                Stages.Add(ProgressStage.StorageCleanupAfterLoad);
            }
            // Index creation needs destination support and either a table that requests indexes or
            // a providers-only run.
            if (Owner.GetDatabase().SupportsIndexes) {
                if (Owner.GetTables().Any(table => table.GetCreateIndexes()) || providersOnly) {
                    Stages.Add(ProgressStage.CreatingIndexes);
                }
            }
            if (Owner.GetEngine().Type.IsMySqlEngine()) {
                Stages.Add(ProgressStage.DropMySqlTempIndexes);
            }
            // Sequences are planned only when IsEngineVersionSupported is true.
            if (Owner.IsEngineVersionSupported()) {
                Stages.Add(ProgressStage.CreatingSequences);
            }
            if (Owner.GetDatabase().SupportsForeignKeys) {
                if (Owner.GetTables().Any(table => table.GetCreateForeignKeys()) || providersOnly) {
                    Stages.Add(ProgressStage.CreatingForeignKeys);
                }
            }
            Stages.Add(ProgressStage.ConversionCleanup);
        }

        /// <summary>
        /// Appends the optional cut-off marker, then the data-moving stages. When
        /// GetMailerCertCheck is true, only the marker is added.
        /// </summary>
        internal void AddCutOffStages(ProgressStage? cutOffStage = null) {
            if (cutOffStage != null) {
                Stages.Add((ProgressStage)cutOffStage);
            }
            if (!Owner.replicationOptions.GetMailerCertCheck()) {
                // The export stage precedes loading only if some source database has a LocalFile.
                if (Owner.GetSourceDatabases().Any(db => db.Engine.Type.ToEngineKind() == EngineKind.FileBased)) {
                    Stages.Add(ProgressStage.ExportData);
                }
                // A data-warehouse target that cannot use single inserts gets TransferData. Every
                // other target gets LoadData.
                Stages.Add(Owner.GetEngine().IsDataWarehouse && !Owner.CanUseSingleInserts()
                    ? ProgressStage.TransferData
                    : ProgressStage.Copying);
            }
        }

        /// <summary>
        /// Comparison runs always use this fixed order. Record counting is skipped only when
        /// GetLogEnabled is true.
        /// </summary>
        internal void AddCompareStages() {
            if (!Owner.replicationOptions.GetLogEnabled()) {
                Stages.Add(ProgressStage.TableRecordCount);
            }
            Stages.Add(ProgressStage.Mapping);
            Stages.Add(ProgressStage.CutOffHot);
            Stages.Add(ProgressStage.CompareData);
        }

        internal void AddValidationStages() {
            // The validation fetch and compare stages are added together, and only when validation
            // is not None and neither mailer flag is set.
            if (Owner.replicationOptions.GetDataValidation() != DataValidation.None) {
                var src = Owner.replicationOptions;
                if (src != null && !src.GetMailerCertCheck() && !src.GetMailerNotify()) {
                    Stages.Add(ProgressStage.DataValidationFetch);
                    Stages.Add(ProgressStage.DataValidationCompare);
                }
            }
        }
    }
}
