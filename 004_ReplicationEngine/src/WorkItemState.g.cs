using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Util.Extensions;

public sealed class WorkItemState : IEquatable<WorkItemState>
{
    public WorkItemState()
    {
    }
    int retryCount;
    int? sourcePartition;
    int? targetPartition;
    int? sourceSlice;
    int? targetSlice;
    int batchSize;
    int priority;
    ReplicationEngine.WorkItems.WorkItemType workItemType;
    NameOptions connection;
    ConnInfoSet tableMap;
    EmptyRecord columnMap;
    SqlFormatOptions foreignKeyInfo;
    ComparisonTask compareData;
    SourceTableDescriptor recordCounter;
    ForeignKeyDefinition2 foreignKeyDefinition;
    IndexDefinition2 indexDefinition;
    ObjectReference sequenceDefinition;
    TextHolder schemaDefinition;
    UserDataTypeRef userTypeDefinition;
    DiffTableDefinition tableDefinition;
    ReplicationRequest deltaCopyContext;
    TableMapping3 tempIndexDefinition;
    TableMapping2 dropTableInfo;
    SectionReference metadataReadInfo;
    ImportSettingsHolder importDataInfo;
    LoadRequest loadTableInfo;
    TableLoadRequest synchronizeInfo;
    TableMapping identityCounterReset;
    LoadRequest2 remoteStreamInfo;
    QualifiedNamePair2 truncateTableInfo;
    TableReference tableSizeEstimator;
    TableSnapshot exportDataInfo;
    QualifiedNameMapping cleanupLoad;
    StorageTarget schemaSettings;
    ReplicationSpec dataValidation;
    ColumnMapping extras;
    DdlStatement ddlFetch;

    protected WorkItemState(WorkItemState original)
    {
        retryCount = original.retryCount;
        sourcePartition = original.sourcePartition;
        targetPartition = original.targetPartition;
        sourceSlice = original.sourceSlice;
        targetSlice = original.targetSlice;
        batchSize = original.batchSize;
        priority = original.priority;
        workItemType = original.workItemType;
        connection = original.connection;
        tableMap = original.tableMap;
        columnMap = original.columnMap;
        foreignKeyInfo = original.foreignKeyInfo;
        compareData = original.compareData;
        recordCounter = original.recordCounter;
        foreignKeyDefinition = original.foreignKeyDefinition;
        indexDefinition = original.indexDefinition;
        sequenceDefinition = original.sequenceDefinition;
        schemaDefinition = original.schemaDefinition;
        userTypeDefinition = original.userTypeDefinition;
        tableDefinition = original.tableDefinition;
        deltaCopyContext = original.deltaCopyContext;
        tempIndexDefinition = original.tempIndexDefinition;
        dropTableInfo = original.dropTableInfo;
        metadataReadInfo = original.metadataReadInfo;
        importDataInfo = original.importDataInfo;
        loadTableInfo = original.loadTableInfo;
        synchronizeInfo = original.synchronizeInfo;
        identityCounterReset = original.identityCounterReset;
        remoteStreamInfo = original.remoteStreamInfo;
        truncateTableInfo = original.truncateTableInfo;
        tableSizeEstimator = original.tableSizeEstimator;
        exportDataInfo = original.exportDataInfo;
        cleanupLoad = original.cleanupLoad;
        schemaSettings = original.schemaSettings;
        dataValidation = original.dataValidation;
        extras = original.extras;
        ddlFetch = original.ddlFetch;
    }

	protected System.Type ModelType => typeof(WorkItemState);
    public int GetRetryCount() => retryCount;

    public void SetRetryCount(int value) => retryCount = value;

    public int? GetSourcePartition() => sourcePartition;

    public void SetSourcePartition(int? value) => sourcePartition = value;

    public int? GetTargetPartition() => targetPartition;

    public void SetTargetPartition(int? value) => targetPartition = value;

    public int? GetSourceSlice() => sourceSlice;

    public void SetSourceSlice(int? value) => sourceSlice = value;

    public int? GetTargetSlice() => targetSlice;

    public void SetTargetSlice(int? value) => targetSlice = value;

    public int GetBatchSize() => batchSize;

    public void SetBatchSize(int value) => batchSize = value;

    public int GetPriority() => priority;

    public void SetPriority(int value) => priority = value;

    public ReplicationEngine.WorkItems.WorkItemType GetWorkItemType() => workItemType;

    public void SetWorkItemType(ReplicationEngine.WorkItems.WorkItemType value) => workItemType = value;

    public NameOptions Connection
    {
        get => connection;
		set => connection = value;
    }

    public ConnInfoSet GetTableMap() => tableMap;

    public void SetTableMap(ConnInfoSet value) => tableMap = value;

    public EmptyRecord GetColumnMap() => columnMap;

    public void SetColumnMap(EmptyRecord value) => columnMap = value;

    public SqlFormatOptions GetForeignKeyInfo() => foreignKeyInfo;

    public void SetForeignKeyInfo(SqlFormatOptions value) => foreignKeyInfo = value;

    public ComparisonTask GetCompareData() => compareData;

    public void SetCompareData(ComparisonTask value) => compareData = value;

    public SourceTableDescriptor GetRecordCounter() => recordCounter;

    public void SetRecordCounter(SourceTableDescriptor value) => recordCounter = value;

    public ForeignKeyDefinition2 GetForeignKeyDefinition() => foreignKeyDefinition;

    public void SetForeignKeyDefinition(ForeignKeyDefinition2 value) => foreignKeyDefinition = value;

    public IndexDefinition2 GetIndexDefinition() => indexDefinition;

    public void SetIndexDefinition(IndexDefinition2 value) => indexDefinition = value;

    public ObjectReference GetSequenceDefinition() => sequenceDefinition;

    public void SetSequenceDefinition(ObjectReference value) => sequenceDefinition = value;

    public TextHolder GetSchemaDefinition() => schemaDefinition;

    public void SetSchemaDefinition(TextHolder value) => schemaDefinition = value;

    public UserDataTypeRef GetUserTypeDefinition() => userTypeDefinition;

    public void SetUserTypeDefinition(UserDataTypeRef value) => userTypeDefinition = value;

    public DiffTableDefinition GetTableDefinition() => tableDefinition;

    public void SetTableDefinition(DiffTableDefinition value) => tableDefinition = value;

    public ReplicationRequest GetDeltaCopyContext() => deltaCopyContext;

    public void SetDeltaCopyContext(ReplicationRequest value) => deltaCopyContext = value;

    public TableMapping3 GetTempIndexDefinition() => tempIndexDefinition;

    public void SetTempIndexDefinition(TableMapping3 value) => tempIndexDefinition = value;

    public TableMapping2 GetDropTableInfo() => dropTableInfo;

    public void SetDropTableInfo(TableMapping2 value) => dropTableInfo = value;

    public SectionReference GetMetadataReadInfo() => metadataReadInfo;

    public void SetMetadataReadInfo(SectionReference value) => metadataReadInfo = value;

    public ImportSettingsHolder GetImportDataInfo() => importDataInfo;

    public void SetImportDataInfo(ImportSettingsHolder value) => importDataInfo = value;

    public LoadRequest GetLoadTableInfo() => loadTableInfo;

    public void SetLoadTableInfo(LoadRequest value) => loadTableInfo = value;

    public TableLoadRequest GetSynchronizeInfo() => synchronizeInfo;

    public void SetSynchronizeInfo(TableLoadRequest value) => synchronizeInfo = value;

    public TableMapping GetIdentityCounterReset() => identityCounterReset;

    public void SetIdentityCounterReset(TableMapping value) => identityCounterReset = value;

    public LoadRequest2 GetRemoteStreamInfo() => remoteStreamInfo;

    public void SetRemoteStreamInfo(LoadRequest2 value) => remoteStreamInfo = value;

    public QualifiedNamePair2 GetTruncateTableInfo() => truncateTableInfo;

    public void SetTruncateTableInfo(QualifiedNamePair2 value) => truncateTableInfo = value;

    public TableReference GetTableSizeEstimator() => tableSizeEstimator;

    public void SetTableSizeEstimator(TableReference value) => tableSizeEstimator = value;

    public TableSnapshot GetExportDataInfo() => exportDataInfo;

    public void SetExportDataInfo(TableSnapshot value) => exportDataInfo = value;

    public QualifiedNameMapping CleanupLoad
    {
        get => cleanupLoad;
		set => cleanupLoad = value;
    }

    public StorageTarget SchemaSettings
    {
        get => schemaSettings;
		set => schemaSettings = value;
    }

    public ReplicationSpec DataValidation
    {
        get => dataValidation;
		set => dataValidation = value;
    }

    internal ColumnMapping Extras
    {
        get => extras;
		set => extras = value;
    }

    public DdlStatement DdlFetch
    {
        get => ddlFetch;
		set => ddlFetch = value;
    }

    public string BuildObjectName() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.ApproximateTableSizes => GetTableSizeEstimator().Name ?? string.Empty,
        ReplicationEngine.WorkItems.WorkItemType.Connect => ResourceStrings.GetString(-1948838202),
        ReplicationEngine.WorkItems.WorkItemType.CountRecords => $"{GetRecordCounter().GetSourceTableName()}",
        ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey => GetForeignKeyDefinition().GetChildSchema().Name ?? string.Empty,
        ReplicationEngine.WorkItems.WorkItemType.CreateIndex => GetIndexDefinition().GetFilter() ?? string.Empty,
        ReplicationEngine.WorkItems.WorkItemType.CreateSequence => $"{GetSequenceDefinition().GetPrimaryName()}",
        ReplicationEngine.WorkItems.WorkItemType.CreateSchema => GetSchemaDefinition().GetText(),
        ReplicationEngine.WorkItems.WorkItemType.CreateUserDataType => GetUserTypeDefinition().UserDataType.Name.ToString(),
        ReplicationEngine.WorkItems.WorkItemType.CreateTable => $"{GetTableDefinition().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.DeltaCopyPreparation => $"{GetQualifiedName()}",
        ReplicationEngine.WorkItems.WorkItemType.Disconnect => ResourceStrings.GetString(-1948838162),
        ReplicationEngine.WorkItems.WorkItemType.DropMySqlTempIndex => $"{GetTempIndexDefinition().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.DropTable => $"{GetDropTableInfo().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.ImportData => $"{GetImportDataInfo().GetSettings().TableNameTarget}",
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => $"{GetLoadTableInfo().SourceTable}",
        ReplicationEngine.WorkItems.WorkItemType.ReadMetadata => ResourceStrings.GetString(-1948838255) + (GetMetadataReadInfo().GetIsFlagged() ? ResourceStrings.GetString(-1948841013) : ResourceStrings.GetString(-1948805062) + (GetMetadataReadInfo().GetTag().HasContent() ? ResourceStrings.GetString(-1948806291) + GetMetadataReadInfo().GetTag() + ResourceStrings.GetString(-1948807411) : null)) + ResourceStrings.GetString(-1948838272),
        ReplicationEngine.WorkItems.WorkItemType.ResetIdentityCounters => $"{GetIdentityCounterReset().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => $"{GetRemoteStreamInfo()?.SourceName}",
        ReplicationEngine.WorkItems.WorkItemType.TruncateTable => $"{GetTruncateTableInfo().GetTarget()}",
        ReplicationEngine.WorkItems.WorkItemType.ExportData => $"{GetExportDataInfo().GetStorageLocation().SourceTableName}",
        ReplicationEngine.WorkItems.WorkItemType.DataValidationFetch => $"{DataValidation.SourceName}{(DataValidation.GetEnabled() ? ResourceStrings.GetString(-1948838240) : ResourceStrings.GetString(-1948838224))}",
        ReplicationEngine.WorkItems.WorkItemType.DataValidationCompare => $"{DataValidation.SourceName}",
        ReplicationEngine.WorkItems.WorkItemType.CompareData => $"{GetCompareData().SourceTable}",
        ReplicationEngine.WorkItems.WorkItemType.CompareSanitize => $"{GetCompareData().SourceTable}",
        ReplicationEngine.WorkItems.WorkItemType.SynchronizeData => $"{GetSynchronizeInfo().SourceName}",
        ReplicationEngine.WorkItems.WorkItemType.FetchDdl => ResourceStrings.GetString(-1948838255) + (DdlFetch.GetIsEnabled() ? ResourceStrings.GetString(-1948841013) : ResourceStrings.GetString(-1948805062) + (DdlFetch.GetScriptText().HasContent() ? ResourceStrings.GetString(-1948806291) + DdlFetch.GetScriptText() + ResourceStrings.GetString(-1948807411) : null)) + ResourceStrings.GetString(-1948838320),
        ReplicationEngine.WorkItems.WorkItemType.CleanupDataLoad => $"{ResourceStrings.GetString(-1948838325)}{CleanupLoad.GetSource()}{ResourceStrings.GetString(-1948808330)}",
        _ => null
    };

    public string BuildOperationDetail() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.CreateIndex => $"{GetIndexDefinition().GetTableName()}{ResourceStrings.GetString(-1948806291)}{string.Join(ResourceStrings.GetString(-1948807396), GetIndexDefinition().GetIncludedColumns())}{ResourceStrings.GetString(-1948807411)}",
        ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey => $"{GetForeignKeyDefinition().GetParentSchema()}{ResourceStrings.GetString(-1948806291)}{string.Join(ResourceStrings.GetString(-1948807396), GetForeignKeyDefinition().GetChildColumns())}{ResourceStrings.GetString(-1948807411)}",
        ReplicationEngine.WorkItems.WorkItemType.ImportData => GetImportDataInfo().GetSettings().Partition > 0 ? $"{ResourceStrings.GetString(-1948838299)}{GetImportDataInfo().GetSettings().Partition}{ResourceStrings.GetString(-1948807411)}" : (GetImportDataInfo().GetSettings().IsIngestionPerSlice && GetImportDataInfo().GetSettings().FileName.HasContent()) ? ResourceStrings.GetString(-1948807403) + GetImportDataInfo().GetSettings().FileName + ResourceStrings.GetString(-1948807411) : null,
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().Options.Partition > 0 ? $"{ResourceStrings.GetString(-1948838299)}{GetRemoteStreamInfo().Options.Partition}{ResourceStrings.GetString(-1948807411)}" : null,
        ReplicationEngine.WorkItems.WorkItemType.CompareSanitize => GetCompareData().Runner.Operation,
        ReplicationEngine.WorkItems.WorkItemType.SynchronizeData => GetSynchronizeInfo().Statistics.Operation,
        _ => null
    };

    public string? GetOperatorSymbol() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.ExportData => ResourceStrings.GetString(-1948838393),
        ReplicationEngine.WorkItems.WorkItemType.ImportData => ResourceStrings.GetString(-1948838377),
        _ => null
    };

    public Meta.QualifiedName? GetQualifiedName() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.CountRecords => GetRecordCounter().GetSourceTableName(),
        ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey => GetForeignKeyDefinition().GetParentTable(),
        ReplicationEngine.WorkItems.WorkItemType.CreateIndex => GetIndexDefinition().GetIndexName(),
        ReplicationEngine.WorkItems.WorkItemType.CreateSequence => GetSequenceDefinition().GetSecondaryName(),
        ReplicationEngine.WorkItems.WorkItemType.CreateTable => GetTableDefinition().GetSourceName(),
        ReplicationEngine.WorkItems.WorkItemType.DeltaCopyPreparation => GetDeltaCopyContext().GetSourceTable(),
        ReplicationEngine.WorkItems.WorkItemType.DropMySqlTempIndex => GetTempIndexDefinition().GetSourceName(),
        ReplicationEngine.WorkItems.WorkItemType.DropTable => GetDropTableInfo().GetSourceName(),
        ReplicationEngine.WorkItems.WorkItemType.ImportData => GetImportDataInfo().GetSettings().TableNameSource,
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => GetLoadTableInfo().SourceTable,
        ReplicationEngine.WorkItems.WorkItemType.ReadMetadata => GetMetadataReadInfo()?.GetReference(),
        ReplicationEngine.WorkItems.WorkItemType.ResetIdentityCounters => GetIdentityCounterReset().GetSourceName(),
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().SourceName,
        ReplicationEngine.WorkItems.WorkItemType.TruncateTable => GetTruncateTableInfo().GetSource(),
        ReplicationEngine.WorkItems.WorkItemType.ExportData => GetExportDataInfo().GetStorageLocation().SourceTableName,
        ReplicationEngine.WorkItems.WorkItemType.DataValidationFetch => DataValidation.SourceName,
        ReplicationEngine.WorkItems.WorkItemType.DataValidationCompare => DataValidation.SourceName,
        ReplicationEngine.WorkItems.WorkItemType.CompareData => GetCompareData().SourceTable,
        ReplicationEngine.WorkItems.WorkItemType.CompareSanitize => GetCompareData().SourceTable,
        ReplicationEngine.WorkItems.WorkItemType.SynchronizeData => GetSynchronizeInfo().SourceName,
        ReplicationEngine.WorkItems.WorkItemType.CleanupDataLoad => CleanupLoad.GetSource(),
        _ => null
    };

    public int GetRecordPartition() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.CountRecords => GetRecordCounter().GetRetryCount(),
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => GetLoadTableInfo().Log.Partition,
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().Options.Partition,
        _ => 0
    };

    public int GetRecordSlice() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => GetLoadTableInfo().Log.Slice,
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().Options.Slice,
        ReplicationEngine.WorkItems.WorkItemType.ExportData => GetExportDataInfo().GetStorageLocation().Slice,
        _ => 0
    };

    public int GetRecordSliceCount() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => GetLoadTableInfo().Log.Slices,
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().Options.Slices,
        ReplicationEngine.WorkItems.WorkItemType.ExportData => GetExportDataInfo().GetStorageLocation().Slices,
        _ => 0
    };

    public string? GetRemoteStoragePath() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().OutputLabel,
        _ => null
    };

    public bool ShouldCompress() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().IsVerified(),
        _ => false
    };

    internal TransferStatistics? GetPartitionSliceInfo() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => GetLoadTableInfo().Log,
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => GetRemoteStreamInfo().Options,
        _ => null
    };

    internal RecordStatistics? GetCompareOperationInfo() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.CompareData => GetCompareData().Runner,
        ReplicationEngine.WorkItems.WorkItemType.SynchronizeData => GetSynchronizeInfo().Statistics,
        _ => null
    };

    public override string? ToString() => GetWorkItemType() switch
    {
        ReplicationEngine.WorkItems.WorkItemType.Connect => ResourceStrings.GetString(-1948783878),
        ReplicationEngine.WorkItems.WorkItemType.Disconnect => ResourceStrings.GetString(-1948783893),
        ReplicationEngine.WorkItems.WorkItemType.ApproximateTableSizes => ResourceStrings.GetString(-1948838345),
        ReplicationEngine.WorkItems.WorkItemType.CountRecords => ResourceStrings.GetString(-1948837925) + GetRecordCounter().GetSourceTableName().AliasedName,
        ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey => $"{ResourceStrings.GetString(-1948837945)}{GetForeignKeyDefinition().GetParentSchema()}",
        ReplicationEngine.WorkItems.WorkItemType.CreateIndex => $"{ResourceStrings.GetString(-1948837905)}{GetIndexDefinition().GetTableName()}",
        ReplicationEngine.WorkItems.WorkItemType.CreateSequence => $"{ResourceStrings.GetString(-1948837990)}{GetSequenceDefinition().GetPrimaryName()}",
        ReplicationEngine.WorkItems.WorkItemType.CreateSchema => ResourceStrings.GetString(-1948838016) + GetSchemaDefinition().GetText(),
        ReplicationEngine.WorkItems.WorkItemType.CreateUserDataType => $"{ResourceStrings.GetString(-1948837972)}{GetUserTypeDefinition().UserDataType.Name}",
        ReplicationEngine.WorkItems.WorkItemType.CreateTable => ResourceStrings.GetString(-1948838058) + GetTableDefinition().GetTargetName().AliasedName,
        ReplicationEngine.WorkItems.WorkItemType.DeltaCopyPreparation => ResourceStrings.GetString(-1948838079),
        ReplicationEngine.WorkItems.WorkItemType.DropMySqlTempIndex => $"{ResourceStrings.GetString(-1948838044)}{GetTempIndexDefinition().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.DropTable => $"{ResourceStrings.GetString(-1948838130)}{GetDropTableInfo().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.ImportData => $"{ResourceStrings.GetString(-1948838081)}{GetImportDataInfo().GetSettings().TableNameTarget}{ResourceStrings.GetString(-1948838698)}{GetImportDataInfo().GetSettings().Partition}",
        ReplicationEngine.WorkItems.WorkItemType.Invalid => ResourceStrings.GetString(-1948838720),
        ReplicationEngine.WorkItems.WorkItemType.LoadTableData => $"{ResourceStrings.GetString(-1948838672)}{GetLoadTableInfo().TargetTable}{ResourceStrings.GetString(-1948838755)}{GetLoadTableInfo().Log.Slice}",
        ReplicationEngine.WorkItems.WorkItemType.ReadMetadata => ResourceStrings.GetString(-1948838765),
        ReplicationEngine.WorkItems.WorkItemType.ResetIdentityCounters => $"{ResourceStrings.GetString(-1948838722)}{GetIdentityCounterReset().GetTargetName()}",
        ReplicationEngine.WorkItems.WorkItemType.StreamDataIntoRemoteStorage => $"{ResourceStrings.GetString(-1948838749)}{GetRemoteStreamInfo().TargetName}{ResourceStrings.GetString(-1948838698)}{GetRemoteStreamInfo().Options.Partition}{ResourceStrings.GetString(-1948838755)}{GetRemoteStreamInfo().Options.Slice}",
        ReplicationEngine.WorkItems.WorkItemType.TruncateTable => $"{ResourceStrings.GetString(-1948838786)}{GetTruncateTableInfo().GetTarget()}",
        ReplicationEngine.WorkItems.WorkItemType.DataValidationFetch => $"{ResourceStrings.GetString(-1948838805)}{DataValidation.SourceName}",
        ReplicationEngine.WorkItems.WorkItemType.DataValidationCompare => $"{ResourceStrings.GetString(-1948838904)}{DataValidation.SourceName}",
        ReplicationEngine.WorkItems.WorkItemType.CompareData => ResourceStrings.GetString(-1948838865) + GetCompareData().SourceTable.AliasedName,
        ReplicationEngine.WorkItems.WorkItemType.CompareSanitize => ResourceStrings.GetString(-1948838438) + GetCompareData().SourceTable.AliasedName,
        ReplicationEngine.WorkItems.WorkItemType.SynchronizeData => ResourceStrings.GetString(-1948838463) + GetSynchronizeInfo().SourceName.AliasedName,
        ReplicationEngine.WorkItems.WorkItemType.FetchDdl => ResourceStrings.GetString(-1948838424) +(DdlFetch.GetIsEnabled() ? ResourceStrings.GetString(-1948841013) : ResourceStrings.GetString(-1948838509) + DdlFetch.GetScriptText()),
        _ => $"{ResourceStrings.GetString(-1948838527)}{GetWorkItemType()}{ResourceStrings.GetString(-1948803537)}"
    };

    protected bool AppendDebugState(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948838477));
        builder.Append(GetRetryCount());
        builder.Append(ResourceStrings.GetString(-1948838489));
        builder.Append(GetSourcePartition());
        builder.Append(ResourceStrings.GetString(-1948838574));
        builder.Append(GetTargetPartition());
        builder.Append(ResourceStrings.GetString(-1948780831));
        builder.Append(GetSourceSlice());
        builder.Append(ResourceStrings.GetString(-1948838536));
        builder.Append(GetTargetSlice());
        builder.Append(ResourceStrings.GetString(-1948838554));
        builder.Append(GetBatchSize());
        builder.Append(ResourceStrings.GetString(-1948838640));
        builder.Append(GetPriority());
        builder.Append(ResourceStrings.GetString(-1948789371));
        builder.Append(GetWorkItemType());
        builder.Append(ResourceStrings.GetString(-1948838653));
        builder.Append(Connection);
        builder.Append(ResourceStrings.GetString(-1948838610));
        builder.Append(GetTableMap());
        builder.Append(ResourceStrings.GetString(-1948833063));
        builder.Append(GetColumnMap());
        builder.Append(ResourceStrings.GetString(-1948833081));
        builder.Append(GetForeignKeyInfo());
        builder.Append(ResourceStrings.GetString(-1948833044));
        builder.Append(GetCompareData());
        builder.Append(ResourceStrings.GetString(-1948833125));
        builder.Append(GetRecordCounter());
        builder.Append(ResourceStrings.GetString(-1948833149));
        builder.Append(GetForeignKeyDefinition());
        builder.Append(ResourceStrings.GetString(-1948833113));
        builder.Append(GetIndexDefinition());
        builder.Append(ResourceStrings.GetString(-1948833202));
        builder.Append(GetSequenceDefinition());
        builder.Append(ResourceStrings.GetString(-1948833168));
        builder.Append(GetSchemaDefinition());
        builder.Append(ResourceStrings.GetString(-1948833256));
        builder.Append(GetUserTypeDefinition());
        builder.Append(ResourceStrings.GetString(-1948833218));
        builder.Append(GetTableDefinition());
        builder.Append(ResourceStrings.GetString(-1948833243));
        builder.Append(GetDeltaCopyContext());
        builder.Append(ResourceStrings.GetString(-1948832828));
        builder.Append(GetTempIndexDefinition());
        builder.Append(ResourceStrings.GetString(-1948832790));
        builder.Append(GetDropTableInfo());
        builder.Append(ResourceStrings.GetString(-1948832873));
        builder.Append(GetMetadataReadInfo());
        builder.Append(ResourceStrings.GetString(-1948832833));
        builder.Append(GetImportDataInfo());
        builder.Append(ResourceStrings.GetString(-1948832859));
        builder.Append(GetLoadTableInfo());
        builder.Append(ResourceStrings.GetString(-1948832946));
        builder.Append(GetSynchronizeInfo());
        builder.Append(ResourceStrings.GetString(-1948832911));
        builder.Append(GetIdentityCounterReset());
        builder.Append(ResourceStrings.GetString(-1948833006));
        builder.Append(GetRemoteStreamInfo());
        builder.Append(ResourceStrings.GetString(-1948832983));
        builder.Append(GetTruncateTableInfo());
        builder.Append(ResourceStrings.GetString(-1948833582));
        builder.Append(GetTableSizeEstimator());
        builder.Append(ResourceStrings.GetString(-1948833549));
        builder.Append(GetExportDataInfo());
        builder.Append(ResourceStrings.GetString(-1948833639));
        builder.Append(CleanupLoad);
        builder.Append(ResourceStrings.GetString(-1948833604));
        builder.Append(SchemaSettings);
        builder.Append(ResourceStrings.GetString(-1948833626));
        builder.Append(DataValidation);
        builder.Append(ResourceStrings.GetString(-1948833720));
        builder.Append(DdlFetch);
        return true;
    }
    public static bool operator !=(WorkItemState? left, WorkItemState? right) => !(left == right);

    public static bool operator ==(WorkItemState? left, WorkItemState? right) => left is null ? right is null : left.Equals(right);

    public override int GetHashCode()
    {
        int hash = EqualityComparer<System.Type>.Default.GetHashCode(ModelType);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(retryCount);
        hash = hash * -1521134295 + EqualityComparer<int?>.Default.GetHashCode(sourcePartition);
        hash = hash * -1521134295 + EqualityComparer<int?>.Default.GetHashCode(targetPartition);
        hash = hash * -1521134295 + EqualityComparer<int?>.Default.GetHashCode(sourceSlice);
        hash = hash * -1521134295 + EqualityComparer<int?>.Default.GetHashCode(targetSlice);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(batchSize);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(priority);
        hash = hash * -1521134295 + EqualityComparer<ReplicationEngine.WorkItems.WorkItemType>.Default.GetHashCode(workItemType);
        hash = hash * -1521134295 + EqualityComparer<NameOptions>.Default.GetHashCode(connection);
        hash = hash * -1521134295 + EqualityComparer<ConnInfoSet>.Default.GetHashCode(tableMap);
        hash = hash * -1521134295 + EqualityComparer<EmptyRecord>.Default.GetHashCode(columnMap);
        hash = hash * -1521134295 + EqualityComparer<SqlFormatOptions>.Default.GetHashCode(foreignKeyInfo);
        hash = hash * -1521134295 + EqualityComparer<ComparisonTask>.Default.GetHashCode(compareData);
        hash = hash * -1521134295 + EqualityComparer<SourceTableDescriptor>.Default.GetHashCode(recordCounter);
        hash = hash * -1521134295 + EqualityComparer<ForeignKeyDefinition2>.Default.GetHashCode(foreignKeyDefinition);
        hash = hash * -1521134295 + EqualityComparer<IndexDefinition2>.Default.GetHashCode(indexDefinition);
        hash = hash * -1521134295 + EqualityComparer<ObjectReference>.Default.GetHashCode(sequenceDefinition);
        hash = hash * -1521134295 + EqualityComparer<TextHolder>.Default.GetHashCode(schemaDefinition);
        hash = hash * -1521134295 + EqualityComparer<UserDataTypeRef>.Default.GetHashCode(userTypeDefinition);
        hash = hash * -1521134295 + EqualityComparer<DiffTableDefinition>.Default.GetHashCode(tableDefinition);
        hash = hash * -1521134295 + EqualityComparer<ReplicationRequest>.Default.GetHashCode(deltaCopyContext);
        hash = hash * -1521134295 + EqualityComparer<TableMapping3>.Default.GetHashCode(tempIndexDefinition);
        hash = hash * -1521134295 + EqualityComparer<TableMapping2>.Default.GetHashCode(dropTableInfo);
        hash = hash * -1521134295 + EqualityComparer<SectionReference>.Default.GetHashCode(metadataReadInfo);
        hash = hash * -1521134295 + EqualityComparer<ImportSettingsHolder>.Default.GetHashCode(importDataInfo);
        hash = hash * -1521134295 + EqualityComparer<LoadRequest>.Default.GetHashCode(loadTableInfo);
        hash = hash * -1521134295 + EqualityComparer<TableLoadRequest>.Default.GetHashCode(synchronizeInfo);
        hash = hash * -1521134295 + EqualityComparer<TableMapping>.Default.GetHashCode(identityCounterReset);
        hash = hash * -1521134295 + EqualityComparer<LoadRequest2>.Default.GetHashCode(remoteStreamInfo);
        hash = hash * -1521134295 + EqualityComparer<QualifiedNamePair2>.Default.GetHashCode(truncateTableInfo);
        hash = hash * -1521134295 + EqualityComparer<TableReference>.Default.GetHashCode(tableSizeEstimator);
        hash = hash * -1521134295 + EqualityComparer<TableSnapshot>.Default.GetHashCode(exportDataInfo);
        hash = hash * -1521134295 + EqualityComparer<QualifiedNameMapping>.Default.GetHashCode(cleanupLoad);
        hash = hash * -1521134295 + EqualityComparer<StorageTarget>.Default.GetHashCode(schemaSettings);
        hash = hash * -1521134295 + EqualityComparer<ReplicationSpec>.Default.GetHashCode(dataValidation);
        hash = hash * -1521134295 + EqualityComparer<ColumnMapping>.Default.GetHashCode(extras);
        hash = hash * -1521134295 + EqualityComparer<DdlStatement>.Default.GetHashCode(ddlFetch);
        return hash;
    }

    public override bool Equals(object? obj) => Equals(obj as WorkItemState);

    public bool Equals(WorkItemState? other) => ReferenceEquals(this, other) || (other is not null && ModelType == other.ModelType && EqualityComparer<int>.Default.Equals(retryCount, other.retryCount) && EqualityComparer<int?>.Default.Equals(sourcePartition, other.sourcePartition) && EqualityComparer<int?>.Default.Equals(targetPartition, other.targetPartition) && EqualityComparer<int?>.Default.Equals(sourceSlice, other.sourceSlice) && EqualityComparer<int?>.Default.Equals(targetSlice, other.targetSlice) && EqualityComparer<int>.Default.Equals(batchSize, other.batchSize) && EqualityComparer<int>.Default.Equals(priority, other.priority) && EqualityComparer<ReplicationEngine.WorkItems.WorkItemType>.Default.Equals(workItemType, other.workItemType) && EqualityComparer<NameOptions>.Default.Equals(connection, other.connection) && EqualityComparer<ConnInfoSet>.Default.Equals(tableMap, other.tableMap) && EqualityComparer<EmptyRecord>.Default.Equals(columnMap, other.columnMap) && EqualityComparer<SqlFormatOptions>.Default.Equals(foreignKeyInfo, other.foreignKeyInfo) && EqualityComparer<ComparisonTask>.Default.Equals(compareData, other.compareData) && EqualityComparer<SourceTableDescriptor>.Default.Equals(recordCounter, other.recordCounter) && EqualityComparer<ForeignKeyDefinition2>.Default.Equals(foreignKeyDefinition, other.foreignKeyDefinition) && EqualityComparer<IndexDefinition2>.Default.Equals(indexDefinition, other.indexDefinition) && EqualityComparer<ObjectReference>.Default.Equals(sequenceDefinition, other.sequenceDefinition) && EqualityComparer<TextHolder>.Default.Equals(schemaDefinition, other.schemaDefinition) && EqualityComparer<UserDataTypeRef>.Default.Equals(userTypeDefinition, other.userTypeDefinition) && EqualityComparer<DiffTableDefinition>.Default.Equals(tableDefinition, other.tableDefinition) && EqualityComparer<ReplicationRequest>.Default.Equals(deltaCopyContext, other.deltaCopyContext) && EqualityComparer<TableMapping3>.Default.Equals(tempIndexDefinition, other.tempIndexDefinition) && EqualityComparer<TableMapping2>.Default.Equals(dropTableInfo, other.dropTableInfo) && EqualityComparer<SectionReference>.Default.Equals(metadataReadInfo, other.metadataReadInfo) && EqualityComparer<ImportSettingsHolder>.Default.Equals(importDataInfo, other.importDataInfo) && EqualityComparer<LoadRequest>.Default.Equals(loadTableInfo, other.loadTableInfo) && EqualityComparer<TableLoadRequest>.Default.Equals(synchronizeInfo, other.synchronizeInfo) && EqualityComparer<TableMapping>.Default.Equals(identityCounterReset, other.identityCounterReset) && EqualityComparer<LoadRequest2>.Default.Equals(remoteStreamInfo, other.remoteStreamInfo) && EqualityComparer<QualifiedNamePair2>.Default.Equals(truncateTableInfo, other.truncateTableInfo) && EqualityComparer<TableReference>.Default.Equals(tableSizeEstimator, other.tableSizeEstimator) && EqualityComparer<TableSnapshot>.Default.Equals(exportDataInfo, other.exportDataInfo) && EqualityComparer<QualifiedNameMapping>.Default.Equals(cleanupLoad, other.cleanupLoad) && EqualityComparer<StorageTarget>.Default.Equals(schemaSettings, other.schemaSettings) && EqualityComparer<ReplicationSpec>.Default.Equals(dataValidation, other.dataValidation) && EqualityComparer<ColumnMapping>.Default.Equals(extras, other.extras) && EqualityComparer<DdlStatement>.Default.Equals(ddlFetch, other.ddlFetch));
    public WorkItemState Clone() => new WorkItemState(this);
}
