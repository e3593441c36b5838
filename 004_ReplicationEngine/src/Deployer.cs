/*
 * Copies one table into another, runs a data import, and checks or validates the result of a copy,
 * each as a static entry point that takes its work item host and writer. TableLoader builds a
 * pipeline from a source reader through a TransformingReader into a Loader, and sends progress
 * through the ChangeWriter as rows move. ValueRangeCheck reads one value from the target column
 * and turns it into matching conditions for both engines. DataValidator runs one validation task
 * on each side and folds them into one result. The remaining types are mutable holders with get
 * and set methods.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Import;
using MetaAdapter.Base.Readers;
using ReplicationEngine.Diff;
using ReplicationEngine.Options;
using Util;
using Util.Extensions;

public static class TableLoader {
  public static async Task<ResultTuple> RunLoadAsync(WorkItemExecutor host, LoadRequest request, NameOptions policy, ChangeWriter options) {
    // Returns success without opening any reader when the policy allows empty input and the
    // loader's behavior does not log complete statements.
    if (policy.GetAllowEmpty() && !ReplicationEngine.Loader.LogsCompleteStatements(request.LoadBehavior)) return ResultTuple.Success;
    TransferStatistics log = request.Log;
    // The work item number is set before the first progress report, so every report carries it.
    log.WorkItemId = host.GetWorkItemNumber();
    ReportProgress(log);
    IDatabase source = host.GetDatabaseFor(request.SourceTable);
    IDatabase target = host.CurrentDatabase;
    // The source row count is queried only when the policy is not required and Slice is positive,
    // and it is reported right away.
    if (!policy.IsRequired && log.Slice > 0) {
      log.RecordsTotal = await source.GetTableRecordCountAsync(request.SourceTable, request.TempTableName, policy.GetMaxLength());
      ReportProgress(log);
    }

    using IDataReader reader = await source.GetTableReaderAsync(request.SourceTable, request.ColumnMappings.GetSourceColumnNames(), request.KeyColumns, request.TempTableName, policy.GetMaxLength());
    using TransformingReader transformer = new(reader, request.ColumnMappings, source, target, host.LogMessage, null);
    transformer.IsTrial = request.IsDryRun;
    transformer.WhitelistedOffsets = request.GetIndexes();
    // Blob values are diverted to an external file writer only when the target has a non-default
    // storage type, and that writer reports transferred bytes through the ChangeWriter.
    if (target.Info.StorageExternalConnInfo.StorageType != default) {
      ExternalFileWriter writer = new(target.Info, request.TargetTable, options.ReserveFileSequenceAsync);
      transformer.ExtractBlob = writer.WriteObject;
    }

    await using ReplicationEngine.Loader loader = new(target, request.TargetTable, request.ColumnMappings, request.LoadBehavior, log, request.WriterInfo, policy.GetAllowEmpty());
    loader.ProgressCallback = ReportProgress;
    loader.ReportError = host.LogFailure;
    loader.SqlToRunBeforeLoad = request.StagingName;
    loader.SqlToRunAfterLoad = request.ErrorTableName;
    loader.LogSql = LogSql;
    loader.LogSqlError = LogError;
    loader.Cancellation = host.GetCancellationToken();
    // Execute pulls rows from the transformer, and its result is converted to ResultTuple.
    return (ResultTuple)await loader.Execute(transformer);

    // Progress reports are started and not awaited, so loading does not wait for them.
    void ReportProgress(TransferStatistics statistics) => options.WriteStartingAsync(statistics).RunAndForget(false);
    void LogError(string message) => host.LogInfo(message, null);
    // SQL text is logged through LogRecordCount with a count of zero and the log's Slice.
    void LogSql(string sql) => host.LogRecordCount(sql, 0, log.Slice);
  }
}

/// <summary>
/// Holds a retry count and two nullable row id bounds, which start at zero and null.
/// </summary>
public sealed class ReadWindow {
  private int _retryCount;
  private long? _minimumRowId;
  private long? _maximumRowId;

  public int GetRetryCount() => _retryCount;

  public void SetRetryCount(int value) => _retryCount = value;

  public long? GetMinimumRowId() => _minimumRowId;

  public void SetMinimumRowId(long? value) => _minimumRowId = value;

  public long? GetMaximumRowId() => _maximumRowId;

  public void SetMaximumRowId(long? value) => _maximumRowId = value;
}

/// <summary>
/// Record equality uses the three private fields, so a setter call changes Equals and GetHashCode
/// results.
/// </summary>
public sealed record TableMapping {
  private QualifiedName _sourceName;
  private QualifiedName _targetName;
  private string _filter;

  public TableMapping(QualifiedName sourceName, QualifiedName targetName, string filter) {
    _sourceName = sourceName;
    _targetName = targetName;
    _filter = filter;
  }

  public QualifiedName GetSourceName() => _sourceName;

  public void SetSourceName(QualifiedName value) => _sourceName = value;

  public QualifiedName GetTargetName() => _targetName;

  public void SetTargetName(QualifiedName value) => _targetName = value;

  public string GetFilter() => _filter;

  public void SetFilter(string value) => _filter = value;

  /// <summary>
  /// The record's generated ToString calls this, and it writes a resource label before each of the
  /// three values.
  /// </summary>
  private bool PrintMembers(System.Text.StringBuilder builder) {
    builder.Append(ResourceStrings.GetString(-1948842286));
    builder.Append(GetSourceName());
    builder.Append(ResourceStrings.GetString(-1948842641));
    builder.Append(GetTargetName());
    builder.Append(ResourceStrings.GetString(-1948836513));
    builder.Append(GetFilter());
    return true;
  }

  /// <summary>
  /// Allows positional deconstruction in source, target, filter order.
  /// </summary>
  public void Deconstruct(out QualifiedName sourceName, out QualifiedName targetName, out string filter) {
    sourceName = GetSourceName();
    targetName = GetTargetName();
    filter = GetFilter();
  }
}

public static class DataImportRunner {
  /// <summary>
  /// Runs an importer created for the current database using the job's settings. Its message is
  /// logged only when the import succeeded and the message has content.
  /// </summary>
  public static async Task<ResultTuple> RunImportAsync(WorkItemExecutor host, ImportSettingsHolder job) {
    IDatabase database = host.CurrentDatabase;
    Result result = await IDataImporter.NewImporter(database).Process(database, job.GetSettings(), host.GetCancellationToken());
    if (result.IsSuccess && result.Message.HasContent()) host.LogMessage(result.Message, null);
    return (ResultTuple)result;
  }
}

internal sealed class ValueRangeCheck {
  /// <summary>
  /// Reads the first row's value from the target column and converts it to a nullable DateTime. It
  /// renders that value as a literal for the target type and for the source type, and writes the
  /// pair of conditions as a range. With no row, maxValue stays null and null is passed to
  /// SqlValue.
  /// </summary>
  public static async Task<ResultTuple> CheckValueRangeAsync(WorkItemExecutor host, ColumnMapping mapping, NameOptions policy, ChangeWriter options) {
    IDatabase target = host.CurrentDatabase;
    string table = target.Expanded((QualifiedName)mapping.TargetTable);
    string column = target.Expanded(mapping.TargetColumn);
    // With an empty alias this is null, which interpolates as nothing.
    string alias = mapping.Alias.HasContent() ? ResourceStrings.GetString(-1948792741) + mapping.Alias : null;
    string sql = $"{ResourceStrings.GetString(-1948840428)}{column}{ResourceStrings.GetString(-1948840442)}{table}{alias}{target.Engine.StatementDelimiter}";
    DateTime? maxValue = null;
    using (IDataReader reader = await target.GetReaderAsync(sql, policy.GetMaxLength(), (CommandParameter[])null)) {
      if (reader.Read()) maxValue = reader[0].ToNullableDateTime();
    }

    string targetValue = target.Engine.SqlValue(new SimpleDataType(new ColumnDataType(target.Engine.Type, mapping.TargetType), default(ColumnType)), false, maxValue);
    string targetCondition = column + ResourceStrings.GetString(-1948798415) + targetValue;
    IDatabase source = host.GetDatabaseFor((QualifiedName)mapping.SourceTable);
    // The source column name is quoted with the source engine's rules.
    string sourceColumn = source.Expanded(mapping.SourceColumn);
    string sourceValue = source.Engine.SqlValue(new SimpleDataType(new ColumnDataType(source.Engine.Type, mapping.SourceType), default(ColumnType)), false, maxValue);
    string sourceCondition = sourceColumn + ResourceStrings.GetString(-1948798415) + sourceValue;
    await options.WriteTableReferenceAsync(new TableReference3(mapping.SourceTable, sourceCondition, targetCondition)).ConfigureAwait(false);
    return ResultTuple.Success;
  }
}

public static class DataValidator {
  /// <summary>
  /// The source and target tasks run one after the other. Any DataValidation value not listed in
  /// the switch throws SwitchExpressionException.
  /// </summary>
  public static async Task<ResultTuple> ValidateTableAsync(ReplicationSpec request, ChangeWriter options) {
    DataValidation validation = request.GetDataValidation();
    ValidationTask source = await options.RunValidationAsync(new ValidationTask(request.SourceName, true, validation));
    ValidationTask target = await options.RunValidationAsync(new ValidationTask(request.SourceName, false, validation));
    ValidationTask result = new(request.SourceName, true, validation);
    result = validation switch {
      DataValidation.RecordCount => CompareRecordCounts(source, target, result),
      DataValidation.TableHash => CompareHashes(source, target, result),
      DataValidation.RecordComparison => result,
    };
    await options.WriteValidationResultAsync(result);
    return ResultTuple.Success;
  }

  /// <summary>
  /// The source row count goes into RowCount and the target row count into ByteCount.
  /// </summary>
  private static ValidationTask CompareRecordCounts(ValidationTask source, ValidationTask target, ValidationTask result) {
    result.SetRowCount(source.GetRowCount());
    result.SetByteCount(target.GetRowCount());
    return result;
  }

  private static ValidationTask CompareHashes(ValidationTask source, ValidationTask target, ValidationTask result) {
    // For example, equal GetDuration values of 42 give RowCount 0, while 42 and 43 give 1.
    result.SetRowCount(source.GetDuration() == target.GetDuration() ? 0 : 1);
    return result;
  }
}

/// <summary>
/// Holds a diff mode and an integer threshold, which starts at zero.
/// </summary>
public sealed class DiffSettings {
  private DiffMode _mode;
  private int _threshold;

  public DiffMode GetMode() => _mode;

  public void SetMode(DiffMode value) => _mode = value;

  public int GetThreshold() => _threshold;

  public void SetThreshold(int value) => _threshold = value;
}
