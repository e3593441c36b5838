/*
 * Collects the results of one project run into a flat, mutable report and turns them into status
 * text, telemetry dictionaries and a debug string. The constructor that takes a project records
 * identity, engines, and table and size counts before the run. Populate is then called with the
 * run's result, messages and per-table counts, and it sets the outcome, the error summary and the
 * record and byte statistics. Durations must be set through their setters before Populate, because
 * Populate computes the per-second rates from them. Equality, hashing and Clone cover every field,
 * but the collection fields are compared and copied by reference.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;
using Meta;
using ReplicationEngine;
using ReplicationEngine.Options;
using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Json;
using Util.Telemetry;
using Util.Telemetry.Events;
using Helper = Util.Helper;

/// <summary>
/// Represents the report of a project run, used for tracking and reporting
/// the outcomes and metrics of data conversion or replication operations.
/// </summary>
/// <remarks>
/// This class provides information about the source and target databases,
/// operation type, performance metrics, and processing outcomes, including timing,
/// record counts, and any errors encountered during execution.
/// </remarks>
public sealed class ProjectRunReport : IToReport, IEquatable<ProjectRunReport>
{
    private ReplicationProjectType _projectType;
    private EngineType _sourceEngine;
    private EngineType _targetEngine;
    private ProjectRunOutcome _runOutcome;
    private DateTime _startTime;
    private DateTime? _endTime;
    private TimeSpan _totalDuration;
    private TimeSpan _schemaDuration;
    private TimeSpan _dataDuration;
    private TimeSpan _cleanupDuration;
    private int _sourceTableCount;
    private int _totalTableCount;
    private int _createTableCount;
    private int _expectExistingCount;
    private int _dataTableCount;
    private int _successfulTableCount;
    private int _errorTableCount;
    private long _sourceBytes;
    private long _bytesProcessed;
    private long _bytesRemaining;
    private double _bytesPerSecond;
    private double _dataBytesPerSecond;
    /// <summary>
    /// Sum of the record counts stored in the selected tables' settings, filled by the project
    /// constructor; a table whose count is unset adds zero.
    /// </summary>
    private long _recordCount;
    /// <summary>
    /// Filled by Populate from either the conversion results or the comparison results, depending
    /// on the project type.
    /// </summary>
    private long _processedRecords;
    /// <summary>
    /// Only set for the validate operations: the data-phase added, changed and deleted records.
    /// Failed records are left out.
    /// </summary>
    private long _extractedRecords;
    private double _recordsPerSecond;
    private double _dataRecordsPerSecond;
    private long _equalRecords;
    private long _addedRecords;
    private long _changedRecords;
    private long _deletedRecords;
    private long _failedRecords;
    /// <summary>
    /// Added, changed, deleted and failed records summed, with equal records excluded; only set for
    /// replication project types.
    /// </summary>
    private long _totalRecords;
    /// <summary>
    /// The _data* counters come from the backup comparison statistics and are filled only for
    /// ReplicateAndValidate and SyncAndValidate runs.
    /// </summary>
    private long _dataEqualRecords;
    private long _dataAddedRecords;
    private long _dataChangedRecords;
    private long _dataDeletedRecords;
    private long _dataFailedRecords;
    /// <summary>
    /// Only set by the constructor for FetchDdl operations; it stays null for other operations
    /// unless a caller sets it.
    /// </summary>
    private string _outputPath;
    private long _errorCount;
    private long _warningCount;
    /// <summary>
    /// Sum of each error collection's CountDistinct, so the same message text in two tables is
    /// counted once per table.
    /// </summary>
    private long _distinctErrorCount;
    private int _runId;
    private Guid _runUuid;
    private int _projectId;
    private Guid _projectUuid;
    private int _projectVersion;
    private string _scriptText;
    private ReplicationOperation _operation;
    private string _summary;
    private bool _enabled;
    private int _priority;
    /// <summary>
    /// Starts empty so that a report built with the parameterless constructor still has a usable
    /// list; Populate replaces it with the names of tables that have counts.
    /// </summary>
    private List<QualifiedName> _tableNames = [];
    /// <summary>
    /// Comparison statistics per table, or an empty array; Populate chooses the source by project
    /// type, so any constructor reset is overwritten there.
    /// </summary>
    private RecordStatistics[] _tableResults = [];
    /// <summary>
    /// Backup comparison statistics, used only by the validate operations to report the data phase
    /// apart from the comparison phase.
    /// </summary>
    private RecordStatistics[] _dataResults = [];
    /// <summary>
    /// Starts empty because Populate adds entries to the existing dictionary through AddRange
    /// rather than replacing it.
    /// </summary>
    private Dictionary<QualifiedName, long?[]> _recordsByTable = [];
    /// <summary>
    /// Same as the records dictionary: Populate appends counts in key order into this instance, so
    /// a second Populate call on the same report would add the same keys again.
    /// </summary>
    private Dictionary<QualifiedName, long?> _countsByTable = [];
    /// <summary>
    /// Transfer statistics taken from each table's progress counters, filled only when the project
    /// type has conversion.
    /// </summary>
    private TransferStatistics[] _conversionResults = [];

    /// <summary>
    /// Leaves every field at its default and every collection empty, for callers that fill the
    /// report through the setters.
    /// </summary>
    public ProjectRunReport()
    {
    }

    /// <summary>
    /// Fills the run's identity, project options and pre-run table and size figures from the
    /// project; run timings, outcome and results stay at defaults until the setters and Populate
    /// supply them.
    /// </summary>
    public ProjectRunReport(int runId, ReplicationProject project, ReplicationOperation operation)
    {
        SetRunId(runId);
        SetProjectId(project.GetProjectId());
        SetProjectUuid(project.GetProjectUuid());
        SetScriptText(project.GetEngineSummary());
        SetOperation(operation);
        SetEnabled(project.GetOptions().IsEnabled());
        SetProjectVersion(runId);
        SetProjectType(project.GetProjectType());
        SetSourceEngine(project.GetFirstDatabase().Engine.Type);
        SourceName = project.GetFirstDatabase().Description;
        SetTargetEngine(project.GetTargetDatabase().Engine.Type);
        TargetName = project.GetTargetDatabase().Description;
        // The label text depends on the project type, so SetProjectType must run before this line.
        ProjectLabel = project.GetOptions().GetProjectLabel(GetProjectType());

        // Materialised once because the selected tables are enumerated several times below.
        ReplicationTable[] tables = project.GetSelectedTables().ToArray();
        // The project's full table count, kept apart from the selected count on the next line, so
        // the two can differ when only part of the project is run.
        SetSourceTableCount(project.GetTableCount());
        SetTotalTableCount(tables.Length);
        // Counts tables for which IsCreatable holds, which is not the same filter as the two
        // TableCreation counts that follow.
        SetDataTableCount(tables.Count(t => t.GetTableCreation() != ReplicationEngine.Options.TableCreation.ExpectExisting));
        SetCreateTableCount(tables.Count(t => t.GetTableCreation() == TableCreation.Recreate));
        SetExpectExistingCount(tables.Count(t => t.GetTableCreation() == TableCreation.ExpectExisting));

        // Tables with no settings are skipped so the sums below never dereference a null settings
        // object.
        TableStatistics[] statistics = tables
            .Where(t => t.GetTableSettings() != null)
            .Select(t => t.GetTableSettings())
            .ToArray();
        // Missing record or byte counts add zero, so three tables with 100, unknown and 50 records
        // give a record count of 150.
        SetRecordCount(statistics.Sum(s => s.Records.GetValueOrDefault()));
        SetSourceBytes(statistics.Sum(s => s.Bytes.GetValueOrDefault()));
        // Explicitly leaves the table results empty until Populate fills them.
        SetTableResults([]);

        // Only FetchDdl writes an output file; it uses the configured output file when that has
        // content, otherwise a file name from the resources inside the application's temp
        // directory.
        if (GetOperation() == ReplicationOperation.FetchDdl)
        {
            SetOutputPath(project.GetOptions().GetOutputFile().HasContent()
                ? project.GetOptions().GetOutputFile()
                : Path.Combine(FileHelper.TempDirApp, ResourceStrings.GetString(-1948782902)));
        }
    }

    /// <summary>
    /// Copy constructor: duplicates direct properties only (depth = 0).
    /// </summary>
    protected ProjectRunReport(ProjectRunReport original)
    {
        // Copies every field one to one, but lists, arrays and dictionaries are copied as
        // references, so the copy and the original share them and changes through one are seen by
        // the other.
        _projectType = original._projectType;
        _sourceEngine = original._sourceEngine;
        _targetEngine = original._targetEngine;
        SourceName = original.SourceName;
        TargetName = original.TargetName;
        ProjectLabel = original.ProjectLabel;
        _runOutcome = original._runOutcome;
        _startTime = original._startTime;
        _endTime = original._endTime;
        _totalDuration = original._totalDuration;
        _schemaDuration = original._schemaDuration;
        _dataDuration = original._dataDuration;
        _cleanupDuration = original._cleanupDuration;
        _sourceTableCount = original._sourceTableCount;
        _totalTableCount = original._totalTableCount;
        _createTableCount = original._createTableCount;
        _expectExistingCount = original._expectExistingCount;
        _dataTableCount = original._dataTableCount;
        _successfulTableCount = original._successfulTableCount;
        _errorTableCount = original._errorTableCount;
        _tableNames = original._tableNames;
        _sourceBytes = original._sourceBytes;
        _bytesProcessed = original._bytesProcessed;
        _bytesRemaining = original._bytesRemaining;
        _bytesPerSecond = original._bytesPerSecond;
        _dataBytesPerSecond = original._dataBytesPerSecond;
        _recordCount = original._recordCount;
        _processedRecords = original._processedRecords;
        _extractedRecords = original._extractedRecords;
        _recordsPerSecond = original._recordsPerSecond;
        _dataRecordsPerSecond = original._dataRecordsPerSecond;
        _tableResults = original._tableResults;
        _equalRecords = original._equalRecords;
        _addedRecords = original._addedRecords;
        _changedRecords = original._changedRecords;
        _deletedRecords = original._deletedRecords;
        _failedRecords = original._failedRecords;
        _totalRecords = original._totalRecords;
        _dataResults = original._dataResults;
        _dataEqualRecords = original._dataEqualRecords;
        _dataAddedRecords = original._dataAddedRecords;
        _dataChangedRecords = original._dataChangedRecords;
        _dataDeletedRecords = original._dataDeletedRecords;
        _dataFailedRecords = original._dataFailedRecords;
        _recordsByTable = original._recordsByTable;
        _countsByTable = original._countsByTable;
        _outputPath = original._outputPath;
        ErrorMessage = original.ErrorMessage;
        _errorCount = original._errorCount;
        _warningCount = original._warningCount;
        _distinctErrorCount = original._distinctErrorCount;
        Details = original.Details;
        _runId = original._runId;
        _runUuid = original._runUuid;
        _projectId = original._projectId;
        _projectUuid = original._projectUuid;
        _projectVersion = original._projectVersion;
        _scriptText = original._scriptText;
        _operation = original._operation;
        _summary = original._summary;
        Tag = original.Tag;
        _enabled = original._enabled;
        _priority = original._priority;
        _conversionResults = original._conversionResults;
    }

    /// <summary>
    /// Returns the type used by Equals and GetHashCode, so two reports compare equal only when both
    /// report this same type.
    /// </summary>
    protected Type GetEqualityContract()
    {
        return typeof(ProjectRunReport);
    }

    /// <summary>
    /// Type of conversion performed
    /// </summary>
    public ReplicationProjectType GetProjectType() => _projectType;

    public void SetProjectType(ReplicationProjectType value) => _projectType = value;

    public EngineType GetSourceEngine() => _sourceEngine;

    public void SetSourceEngine(EngineType value) => _sourceEngine = value;

    public EngineType GetTargetEngine() => _targetEngine;

    public void SetTargetEngine(EngineType value) => _targetEngine = value;

    public string SourceName { get; set; }

    public string TargetName { get; set; }

    public string ProjectLabel { get; set; }

    /// <summary>
    /// Outcome of the project
    /// </summary>
    public ProjectRunOutcome GetRunOutcome() => _runOutcome;

    public void SetRunOutcome(ProjectRunOutcome value) => _runOutcome = value;

    /// <summary>
    /// Message text associated with the outcome
    /// </summary>
    public string GetStatusText()
    {
        // Integer share of successful tables, for example 7 successful out of 10 gives 700 divided
        // by 10, which is 70.
        int percent = (int)MathSimple.Div(GetSuccessfulTableCount() * 100, GetTotalTableCount());
        // Builds the status text from resource strings and the outcome; only the HasErrors text
        // uses the counts and the percentage, and the failure texts enclose ErrorMessage.
        return GetRunOutcome() switch
        {
            ProjectRunOutcome.Perfect => ResourceStrings.GetString(-1948782854),
            ProjectRunOutcome.HasErrors =>
                $"{ResourceStrings.GetString(-1948782877)}{GetSuccessfulTableCount()}{ResourceStrings.GetString(-1948782916)}{Helper.Pluralize((long)GetTotalTableCount(), ResourceStrings.GetString(-1948804431))}{ResourceStrings.GetString(-1948782931)}{percent}{ResourceStrings.GetString(-1948783019)}",
            ProjectRunOutcome.UserCanceled => ResourceStrings.GetString(-1948783026),
            ProjectRunOutcome.FatalError => ResourceStrings.GetString(-1948782994) + ErrorMessage + ResourceStrings.GetString(-1948807411),
            ProjectRunOutcome.ConnectionFailed => ResourceStrings.GetString(-1948783104) + ErrorMessage + ResourceStrings.GetString(-1948807411),
            _ => throw new SwitchExpressionException(GetRunOutcome())
        };
    }

    /// <summary>
    /// Start Time
    /// </summary>
    public DateTime GetStartTime() => _startTime;

    public void SetStartTime(DateTime value) => _startTime = value;

    /// <summary>
    /// End Time
    /// </summary>
    public DateTime? GetEndTime() => _endTime;

    public void SetEndTime(DateTime? value) => _endTime = value;

    /// <summary>
    /// Total duration time
    /// </summary>
    public TimeSpan GetTotalDuration() => _totalDuration;

    public void SetTotalDuration(TimeSpan value) => _totalDuration = value;

    public TimeSpan GetSchemaDuration() => _schemaDuration;

    public void SetSchemaDuration(TimeSpan value) => _schemaDuration = value;

    public TimeSpan GetDataDuration() => _dataDuration;

    public void SetDataDuration(TimeSpan value) => _dataDuration = value;

    public TimeSpan GetCleanupDuration() => _cleanupDuration;

    public void SetCleanupDuration(TimeSpan value) => _cleanupDuration = value;

    public int GetSourceTableCount() => _sourceTableCount;

    public void SetSourceTableCount(int value) => _sourceTableCount = value;

    public int GetTotalTableCount() => _totalTableCount;

    public void SetTotalTableCount(int value) => _totalTableCount = value;

    public int GetCreateTableCount() => _createTableCount;

    public void SetCreateTableCount(int value) => _createTableCount = value;

    /// <summary>
    /// Count of items that expected to already exist
    /// </summary>
    public int GetExpectExistingCount() => _expectExistingCount;

    public void SetExpectExistingCount(int value) => _expectExistingCount = value;

    public int GetDataTableCount() => _dataTableCount;

    public void SetDataTableCount(int value) => _dataTableCount = value;

    public int GetSuccessfulTableCount() => _successfulTableCount;

    public void SetSuccessfulTableCount(int value) => _successfulTableCount = value;

    public int GetErrorTableCount() => _errorTableCount;

    public void SetErrorTableCount(int value) => _errorTableCount = value;

    public List<QualifiedName> GetTableNames() => _tableNames;

    public void SetTableNames(List<QualifiedName> value) => _tableNames = value;

    public long GetSourceBytes() => _sourceBytes;

    public void SetSourceBytes(long value) => _sourceBytes = value;

    public long GetBytesProcessed() => _bytesProcessed;

    public void SetBytesProcessed(long value) => _bytesProcessed = value;

    public long GetBytesRemaining() => _bytesRemaining;

    public void SetBytesRemaining(long value) => _bytesRemaining = value;

    /// <summary>
    /// Bytes processed per second
    /// </summary>
    public double GetBytesPerSecond() => _bytesPerSecond;

    public void SetBytesPerSecond(double value) => _bytesPerSecond = value;

    public double GetDataBytesPerSecond() => _dataBytesPerSecond;

    public void SetDataBytesPerSecond(double value) => _dataBytesPerSecond = value;

    public long GetRecordCount() => _recordCount;

    public void SetRecordCount(long value) => _recordCount = value;

    public long GetProcessedRecords() => _processedRecords;

    public void SetProcessedRecords(long value) => _processedRecords = value;

    public long GetExtractedRecords() => _extractedRecords;

    public void SetExtractedRecords(long value) => _extractedRecords = value;

    /// <summary>
    /// Records processed per second
    /// </summary>
    public double GetRecordsPerSecond() => _recordsPerSecond;

    public void SetRecordsPerSecond(double value) => _recordsPerSecond = value;

    public double GetDataRecordsPerSecond() => _dataRecordsPerSecond;

    public void SetDataRecordsPerSecond(double value) => _dataRecordsPerSecond = value;

    public RecordStatistics[] GetTableResults() => _tableResults;

    public void SetTableResults(RecordStatistics[] value) => _tableResults = value;

    public long GetEqualRecords() => _equalRecords;

    public void SetEqualRecords(long value) => _equalRecords = value;

    public long GetAddedRecords() => _addedRecords;

    public void SetAddedRecords(long value) => _addedRecords = value;

    public long GetChangedRecords() => _changedRecords;

    public void SetChangedRecords(long value) => _changedRecords = value;

    public long GetDeletedRecords() => _deletedRecords;

    public void SetDeletedRecords(long value) => _deletedRecords = value;

    public long GetFailedRecords() => _failedRecords;

    public void SetFailedRecords(long value) => _failedRecords = value;

    public long GetTotalRecords() => _totalRecords;

    public void SetTotalRecords(long value) => _totalRecords = value;

    public RecordStatistics[] GetDataResults() => _dataResults;

    public void SetDataResults(RecordStatistics[] value) => _dataResults = value;

    public long GetDataEqualRecords() => _dataEqualRecords;

    public void SetDataEqualRecords(long value) => _dataEqualRecords = value;

    public long GetDataAddedRecords() => _dataAddedRecords;

    public void SetDataAddedRecords(long value) => _dataAddedRecords = value;

    public long GetDataChangedRecords() => _dataChangedRecords;

    public void SetDataChangedRecords(long value) => _dataChangedRecords = value;

    public long GetDataDeletedRecords() => _dataDeletedRecords;

    public void SetDataDeletedRecords(long value) => _dataDeletedRecords = value;

    public long GetDataFailedRecords() => _dataFailedRecords;

    public void SetDataFailedRecords(long value) => _dataFailedRecords = value;

    public Dictionary<QualifiedName, long?[]> GetRecordsByTable() => _recordsByTable;

    public void SetRecordsByTable(Dictionary<QualifiedName, long?[]> value) => _recordsByTable = value;

    /// <summary>
    /// Record count
    /// </summary>
    public Dictionary<QualifiedName, long?> GetCountsByTable() => _countsByTable;

    public void SetCountsByTable(Dictionary<QualifiedName, long?> value) => _countsByTable = value;

    public string GetOutputPath() => _outputPath;

    public void SetOutputPath(string value) => _outputPath = value;

    /// <summary>
    /// Error message
    /// </summary>
    public string ErrorMessage { get; set; }

    /// <summary>
    /// Counts a report as having issues when there is at least one error or a non-empty
    /// ErrorMessage; warnings alone never make this true.
    /// </summary>
    public bool HasAnyIssues() => GetErrorCount() > 0 || ErrorMessage.HasContent();

    public bool HasErrors() => GetErrorCount() > 0;

    public bool HasWarnings() => GetWarningCount() > 0;

    public long GetErrorCount() => _errorCount;

    public void SetErrorCount(long value) => _errorCount = value;

    /// <summary>
    /// Count of warnings
    /// </summary>
    public long GetWarningCount() => _warningCount;

    public void SetWarningCount(long value) => _warningCount = value;

    /// <summary>
    /// Count of distinct messages
    /// </summary>
    public long GetDistinctErrorCount() => _distinctErrorCount;

    public void SetDistinctErrorCount(long value) => _distinctErrorCount = value;

    public string Details { get; set; }

    /// <summary>
    /// The interface form starts from the shared base dictionary and adds a duration plus change
    /// counts that depend on the operation kind; SendRunFinishEvent uses this form, while
    /// SendTelemetry uses the base dictionary only.
    /// </summary>
    Dictionary<string, string> IToReport.ToReportDictionary()
    {
        Dictionary<string, string> rv = ToReportDictionary();

        // The checks run in order, so an operation that is both a conversion and a data operation
        // reports only the conversion figures, and an operation matching none of them gets just
        // the base entries.
        if (GetOperation().IsConversion())
        {
            // Total duration in seconds is formatted with two decimals, for example 12.3456
            // seconds becomes 12.35.
            rv.Add(ResourceStrings.GetString(-1948783062), GetTotalDuration().TotalSeconds.ToReport(2));
        }
        else if (GetOperation().IsRowVersionOperation())
        {
            // Row-version operations report the data-phase duration and the data-phase change
            // counts, while the equal count comes from the comparison totals.
            rv.Add(ResourceStrings.GetString(-1948783062), GetDataDuration().TotalSeconds.ToReport(2));
            // Each AddIfNotZero call returns the dictionary, so the chain adds only the nonzero
            // counts to the same dictionary.
            rv
                .AddIfNotZero(ResourceStrings.GetString(-1948782631), GetEqualRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782647), GetDataAddedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782599), GetDataChangedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782613), GetDataDeletedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782699), GetDataFailedRecords());
        }
        else if (GetOperation().IsDataOperation())
        {
            // Other data operations report the schema duration together with the comparison-phase
            // counters.
            rv.Add(ResourceStrings.GetString(-1948783062), GetSchemaDuration().TotalSeconds.ToReport(2));
            rv
                .AddIfNotZero(ResourceStrings.GetString(-1948782631), GetEqualRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782647), GetAddedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782599), GetChangedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782613), GetDeletedRecords())
                .AddIfNotZero(ResourceStrings.GetString(-1948782699), GetFailedRecords());
        }

        return rv;
    }

    /// <summary>
    /// Base set of report entries shared by both telemetry paths: five entries always added, then
    /// the optional counts and texts.
    /// </summary>
    private Dictionary<string, string> ToReportDictionary()
    {
        Dictionary<string, string> rv = new();

        // Operation, label, outcome, error count and start time are always present, even when the
        // count is zero.
        rv.AddRange<string, string>([
            new(ResourceStrings.GetString(-1948782714), GetOperation().ToEnumMember()),
            new(ResourceStrings.GetString(-1948782666), ProjectLabel),
            new(ResourceStrings.GetString(-1948782687), GetRunOutcome().ToEnumMember()),
            new(ResourceStrings.GetString(-1948782761), $"{GetErrorCount()}"),
            new(ResourceStrings.GetString(-1948782783), TelemetryHelper.SanitizeToString(GetStartTime()))
        ]);

        // Table, record and byte figures are only added when nonzero, so a run that never touched
        // tables sends a shorter dictionary.
        rv
            .AddIfNotZero(ResourceStrings.GetString(-1948782734), GetSourceTableCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948782750), GetTotalTableCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948782829), GetCreateTableCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948782788), GetExpectExistingCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948782804), GetDataTableCount())
            .AddIfHasContent(ResourceStrings.GetString(-1948783395), Helper.AppName is AppName.Tasks ? null : ErrorMessage)
            .AddIfNotZero(ResourceStrings.GetString(-1948783409), GetDistinctErrorCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948783366), GetErrorTableCount())
            .AddIfHasContent(ResourceStrings.GetString(-1948783382), Helper.AppName is AppName.Tasks ? null : Details)
            .AddIfNotZero(ResourceStrings.GetString(-1948783461), GetRecordCount())
            .AddIfNotZero(ResourceStrings.GetString(-1948783479), GetProcessedRecords())
            .AddIfNotZero(ResourceStrings.GetString(-1948783431), GetSourceBytes())
            .AddIfNotZero(ResourceStrings.GetString(-1948783447), GetBytesProcessed())
            .AddIfNotZero(ResourceStrings.GetString(-1948783525), GetCleanupDuration().TotalSeconds)
            ;

        return rv;
    }

    /// <summary>Send run analytics as telemetry</summary>
    public void SendTelemetry()
    {
        // Sets the project and run identity on the telemetry context before sending, so the
        // analytics event is attributed to this run.
        TelemetrySvc.SetupContextProject(GetProjectId(), GetProjectUuid(), GetRunId(), GetRunUuid());
        // Uses the private dictionary, so durations and change counts from the interface form are
        // not part of this event.
        Dictionary<string, string> data = ToReportDictionary();
        TelemetrySvc.Send(TelemetryEventType.Analytics, data);
    }

    /// <summary>
    /// Builds a run-finish event from the engines, names and full report dictionary, and sends it
    /// with a context copied for this run; the callback receives the outcome of the send.
    /// </summary>
    public void SendRunFinishEvent(DateTime? onExitEnd, Func<TelemetryEvent, bool, Task> send)
    {
        // The engines are converted to their codes through BaseEngine, and each code is placed
        // next to the matching name in the argument order.
        RunFinishEvent telemetry = new(
            GetProjectType().ToEnumMember(),
            BaseEngine.CodeFromType(GetSourceEngine()),
            SourceName,
            BaseEngine.CodeFromType(GetTargetEngine()),
            TargetName);

        // The caller's callback is attached to the event so the caller learns the send result; its
        // bool argument comes from the event code.
        telemetry.OnResult = send;

        // Both timestamps pass through the sanitiser, which also receives the null value when
        // either one is unset.
        telemetry.Data.Add(ResourceStrings.GetString(-1948783548), TelemetryHelper.SanitizeToString(onExitEnd));
        telemetry.Data.Add(ResourceStrings.GetString(-1948783499), TelemetryHelper.SanitizeToString(GetEndTime()));

        // Adds the whole interface dictionary, including the operation-specific duration and
        // counts, on top of the two timestamps.
        telemetry.Data.AddRange(((IToReport)this).ToReportDictionary());

        // The with expression produces a modified copy, so the shared TelemetrySvc.Context keeps
        // its own values while this event carries the run's ids.
        telemetry.Context = TelemetrySvc.Context with
        {
            ProjectId = GetProjectId(),
            ProjectUuid = GetProjectUuid(),
            RunId = GetRunId(),
            RunUuid = GetRunUuid()
        };
        TelemetrySvc.Send(telemetry);
    }

    /// <summary>
    /// The internal id of the run (not the Database RunId)
    /// </summary>
    public int GetRunId() => _runId;

    public void SetRunId(int value) => _runId = value;

    /// <summary>
    /// The Uuid of the run
    /// </summary>
    public Guid GetRunUuid() => _runUuid;

    public void SetRunUuid(Guid value) => _runUuid = value;

    /// <summary>
    /// The ID of the Project
    /// </summary>
    public int GetProjectId() => _projectId;

    public void SetProjectId(int value) => _projectId = value;

    /// <summary>
    /// The Uuid of the Project
    /// </summary>
    public Guid GetProjectUuid() => _projectUuid;

    public void SetProjectUuid(Guid value) => _projectUuid = value;

    public int GetProjectVersion() => _projectVersion;

    public void SetProjectVersion(int value) => _projectVersion = value;

    public string GetScriptText() => _scriptText;

    public void SetScriptText(string value) => _scriptText = value;

    /// <summary>
    /// The replication operation
    /// </summary>
    public ReplicationOperation GetOperation() => _operation;

    public void SetOperation(ReplicationOperation value) => _operation = value;

    public string GetSummary() => _summary;

    public void SetSummary(string value) => _summary = value;

    public string Tag { get; set; }

    public bool IsEnabled() => _enabled;

    public void SetEnabled(bool value) => _enabled = value;

    public int GetPriority() => _priority;

    public void SetPriority(int value) => _priority = value;

    public TransferStatistics[] GetConversionResults() => _conversionResults;

    public void SetConversionResults(TransferStatistics[] value) => _conversionResults = value;

    /// <summary>
    /// Fills the outcome, error summary and statistics from a finished run. The constructor (or the
    /// table count setters) and the duration setters must run first, because the successful table
    /// count and the rates are derived from them here.
    /// </summary>
    public void Populate(
        ResultTuple result,
        ProgressStage? stage,
        ReplicationTable[] tables,
        IDictionary<QualifiedName, MessageCollection> errors,
        IDictionary<QualifiedName, MessageCollection> warnings,
        IDictionary<QualifiedName, long?> counts,
        IDictionary<QualifiedName, long?[]> records)
    {
        // Outcome comes first, then messages, then statistics; the later steps read the counts set
        // earlier, such as the total table count used in CollectMessages.
        SetOutcome();
        CollectMessages();
        CollectStatistics();

        // Entries are appended sorted by table name into the existing dictionaries rather than
        // replacing them.
        GetCountsByTable().AddRange(counts.OrderBy(c => c.Key));
        GetRecordsByTable().AddRange(records.OrderBy(r => r.Key));
        // Only tables for which HasCounts holds are named, so the list can be shorter than the
        // selected tables.
        SetTableNames(tables.Where(t => t.GetTableSettings().Records.HasValue).Select(t => t.GetSourceName()).ToList());

        // Chooses the outcome: cancellation wins over failure, failure is split by the stage it
        // happened in, and otherwise the error dictionary decides.
        void SetOutcome()
        {
            // Checked first, so a run that was both cancelled and failed is reported as
            // UserCanceled, still carrying the result's error message.
            if (result.Cancelled)
            {
                SetRunOutcome(ProjectRunOutcome.UserCanceled);
                ErrorMessage = result.ErrorMessage;
                return;
            }

            // A failed run keeps the error message from the result so GetStatusText can embed it.
            if (result.Failed)
            {
                ErrorMessage = result.ErrorMessage;
                // A null stage becomes the enum's default value; only the Connecting stage maps to
                // ConnectionFailed, every other stage gives FatalError.
                SetRunOutcome(stage.GetValueOrDefault() == ProgressStage.Connecting
                    ? ProjectRunOutcome.ConnectionFailed
                    : ProjectRunOutcome.FatalError);
                return;
            }

            // Any entry in the error dictionary, including one under the empty name, makes the
            // outcome HasErrors; warnings never change the outcome.
            SetRunOutcome(errors.Any() ? ProjectRunOutcome.HasErrors : ProjectRunOutcome.Perfect);
        }

        // Sums the message counts and writes a short text summary of the first errors into
        // Details.
        void CollectMessages()
        {
            // Total errors is the sum of each collection's Length, so one table with 4 messages
            // and another with 2 gives 6.
            SetErrorCount(errors.Sum(e => e.Value.Length));
            SetDistinctErrorCount(errors.Sum(e => e.Value.CountDistinct));
            SetWarningCount(warnings.Sum(w => w.Value.Length));
            // Errors stored under QualifiedName.Empty are not tied to a table, so they add to the
            // error count but not to the error table count.
            SetErrorTableCount(errors.Keys.Count(k => k != QualifiedName.Empty));
            // For example 10 total tables with error keys Empty, A and B gives 2 error tables and
            // 8 successful ones.
            SetSuccessfulTableCount(GetTotalTableCount() - GetErrorTableCount());

            // The summary covers at most five error entries in key order and at most three
            // messages from each.
            int tableIndex = 0;
            foreach (KeyValuePair<QualifiedName, MessageCollection> entry in errors.OrderBy(e => e.Key))
            {
                // Return is used here rather than break, so the loop ends at the sixth entry; this
                // is the last step of CollectMessages, so nothing after it is skipped.
                if (++tableIndex > 5)
                {
                    return;
                }

                // A table heading is written only for a key with content, so errors under the
                // empty name are listed without a heading.
                if (entry.Key.HasContent())
                {
                    // Details starts as null, and concatenating null gives an empty string, so the
                    // summary text always begins with a line break.
                    Details = Details + Environment.NewLine + ResourceStrings.GetString(-1948784785) + entry.Key + ResourceStrings.GetString(-1948784866);
                }

                // Counts messages within the current entry; it is incremented before the check, so
                // the values 1 to 3 are the ones printed.
                int messageIndex = 0;
                foreach (KeyValuePair<string, int> message in entry.Value.Messages)
                {
                    // Break leaves only the inner loop, so the next error entry is still
                    // summarised.
                    if (++messageIndex > 3)
                    {
                        break;
                    }

                    // Each line holds the message's index, the number paired with the message, and
                    // the message text itself.
                    Details = Details + Environment.NewLine + ResourceStrings.GetString(-1948784873) + messageIndex.ToString() +
                        ResourceStrings.GetString(-1948806291) + message.Value.ToString() + ResourceStrings.GetString(-1948784892) + message.Key;
                }
            }
        }

        // Computes record and byte totals and per-second rates; conversion and replication use
        // different sources and different durations.
        void CollectStatistics()
        {
            // A project type with conversion is handled here and returns early, so a type that
            // also has replication never reaches the replication branch.
            if (GetProjectType().HasConversion())
            {
                // Tables without transfer statistics are skipped, and the array is read again by
                // the two sums below.
                SetConversionResults(tables
                    .Where(t => t.GetProgressCounters().GetResult() != null)
                    .Select(t => t.GetProgressCounters().GetResult())
                    .ToArray());
                // Processed records and bytes are the sums over all tables with transfer
                // statistics.
                SetProcessedRecords(GetConversionResults().Sum(r => r.RecordsProcessed));
                SetBytesProcessed(GetConversionResults().Sum(r => r.BytesProcessed));
                // The rate divides by the total duration and rounds up, for example 1,000 records
                // over 4.2 seconds gives 238.1 and then 239; the cast to int stores whole numbers
                // in the double field.
                SetRecordsPerSecond((int)Math.Ceiling(MathSimple.Div((double)GetProcessedRecords(), GetTotalDuration().TotalSeconds)));
                SetBytesPerSecond((int)Math.Ceiling(MathSimple.Div((double)GetBytesProcessed(), GetTotalDuration().TotalSeconds)));
                // Comparison results are kept only for tables that use RecordComparison validation
                // and actually have comparison statistics.
                SetTableResults(tables
                    .Where(t => t != null && t.GetDataValidation() == DataValidation.RecordComparison && t.GetComparisonStats() != null)
                    .Select(t => t.GetComparisonStats())
                    .ToArray());
                // Stops here so conversion runs never fill the equal, added, changed or deleted
                // counters.
                return;
            }

            // A project type with neither conversion nor replication leaves all statistics at
            // their defaults.
            if (GetProjectType().HasReplication())
            {
                // Replication takes every table that has comparison statistics, regardless of its
                // validation setting.
                SetTableResults(tables
                    .Where(t => t.GetComparisonStats() != null)
                    .Select(t => t.GetComparisonStats())
                    .ToArray());
                // Processed records and bytes are summed from the comparison statistics, not from
                // transfer statistics.
                SetProcessedRecords(GetTableResults().Sum(r => r.RecordsProcessed));
                SetBytesProcessed(GetTableResults().Sum(r => r.BytesProcessed));
                // Replication rates divide by the schema duration, not the total duration, and
                // round up in the same way.
                SetRecordsPerSecond((int)Math.Ceiling(MathSimple.Div((double)GetProcessedRecords(), GetSchemaDuration().TotalSeconds)));
                SetBytesPerSecond((int)Math.Ceiling(MathSimple.Div((double)GetBytesProcessed(), GetSchemaDuration().TotalSeconds)));
                // Per-category totals across all compared tables; the categories are summed
                // separately and are not checked to add up to the processed count.
                SetEqualRecords(GetTableResults().Sum(r => r.EqualRecords));
                SetAddedRecords(GetTableResults().Sum(r => r.AddedRecords));
                SetChangedRecords(GetTableResults().Sum(r => r.ChangedRecords));
                SetDeletedRecords(GetTableResults().Sum(r => r.DeletedRecords));
                SetFailedRecords(GetTableResults().Sum(r => r.FailedRecords));
                // Equal records are left out, so 5 added, 3 changed, 1 deleted and 2 failed give a
                // total of 11.
                SetTotalRecords(GetAddedRecords() + GetChangedRecords() + GetDeletedRecords() + GetFailedRecords());

                // Only the validate operations report a separate data phase from the backup
                // comparison statistics.
                if (GetOperation() is ReplicationOperation.ReplicateAndValidate or ReplicationOperation.SyncAndValidate)
                {
                    // Copies each table's equal count from its comparison statistics into its
                    // backup statistics before they are read, so both phases report the same equal
                    // counts; this changes the tables' backup objects.
                    tables
                        .Where(t => t.GetComparisonStats() != null && t.GetComparisonStatsBackup() != null)
                        .ForEach(t => t.GetComparisonStatsBackup().EqualRecords = t.GetComparisonStats().EqualRecords);
                    // The data-phase equal count is the comparison total and is not summed from
                    // the backups.
                    SetDataEqualRecords(GetEqualRecords());
                    // Only tables with backup statistics are included, which can be fewer than the
                    // tables used for the comparison totals.
                    SetDataResults(tables
                        .Where(t => t.GetComparisonStatsBackup() != null)
                        .Select(t => t.GetComparisonStatsBackup())
                        .ToArray());
                    SetDataAddedRecords(GetDataResults().Sum(r => r.AddedRecords));
                    SetDataChangedRecords(GetDataResults().Sum(r => r.ChangedRecords));
                    SetDataDeletedRecords(GetDataResults().Sum(r => r.DeletedRecords));
                    SetDataFailedRecords(GetDataResults().Sum(r => r.FailedRecords));
                    // Extracted records exclude failed records, for example 5 added, 3 changed and
                    // 1 deleted in the data phase give 9.
                    SetExtractedRecords(GetDataAddedRecords() + GetDataChangedRecords() + GetDataDeletedRecords());

                    // The data-phase bytes are added to the bytes already processed, but only
                    // after BytesPerSecond was set above, so that rate still covers the comparison
                    // bytes alone.
                    long dataBytes = GetDataResults().Sum(r => r.BytesProcessed);
                    SetBytesProcessed(GetBytesProcessed() + dataBytes);
                    // Data-phase rates divide the data bytes and extracted records by the data
                    // duration, rounding up to whole numbers.
                    SetDataBytesPerSecond((int)Math.Ceiling(MathSimple.Div((double)dataBytes, GetDataDuration().TotalSeconds)));
                    SetDataRecordsPerSecond((int)Math.Ceiling(MathSimple.Div((double)GetExtractedRecords(), GetDataDuration().TotalSeconds)));
                }
            }
        }
    }

    /// <summary>
    /// Generate a human-readable representation of the object.
    /// </summary>
    public override string ToString()
    {
        // Record-style text: a resource prefix, the members written by AppendMembers, a space and
        // a closing brace.
        StringBuilder sb = new(ResourceStrings.GetString(-1948783516));
        sb.Append(ResourceStrings.GetString(-1948799053));
        // AppendMembers always returns true, so the space before the brace is always written.
        if (AppendMembers(sb))
        {
            sb.Append(' ');
        }

        sb.Append('}');

        return sb.ToString();
    }

    /// <summary>
    /// Appends every member as a label and value pair to the builder; the result tells ToString
    /// that at least one member was written.
    /// </summary>
    protected bool AppendMembers(StringBuilder sb)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly exhausted, before
        // any text is appended.
        RuntimeHelpers.EnsureSufficientExecutionStack();

        sb.Append(ResourceStrings.GetString(-1948783597));
        sb.Append(GetProjectType().ToString());
        sb.Append(ResourceStrings.GetString(-1948783560));
        sb.Append(GetSourceEngine().ToString());
        sb.Append(ResourceStrings.GetString(-1948783140));
        sb.Append(GetTargetEngine().ToString());
        sb.Append(ResourceStrings.GetString(-1948783168));
        sb.Append(SourceName);
        sb.Append(ResourceStrings.GetString(-1948783129));
        sb.Append(TargetName);
        sb.Append(ResourceStrings.GetString(-1948783226));
        sb.Append(ProjectLabel);
        sb.Append(ResourceStrings.GetString(-1948783187));
        sb.Append(GetRunOutcome().ToString());
        sb.Append(ResourceStrings.GetString(-1948783272));
        sb.Append(GetStartTime().ToString());
        sb.Append(ResourceStrings.GetString(-1948783291));
        sb.Append(GetEndTime().ToString());
        sb.Append(ResourceStrings.GetString(-1948783248));
        sb.Append(GetTotalDuration().ToString());
        sb.Append(ResourceStrings.GetString(-1948783336));
        sb.Append(GetSchemaDuration().ToString());
        sb.Append(ResourceStrings.GetString(-1948783298));
        sb.Append(GetDataDuration().ToString());
        sb.Append(ResourceStrings.GetString(-1948785955));
        sb.Append(GetCleanupDuration().ToString());
        sb.Append(ResourceStrings.GetString(-1948785974));
        sb.Append(GetSourceTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948785940));
        sb.Append(GetTotalTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948786025));
        sb.Append(GetCreateTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948785991));
        sb.Append(GetExpectExistingCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948786087));
        sb.Append(GetDataTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948786056));
        sb.Append(GetSuccessfulTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948786145));
        sb.Append(GetErrorTableCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948786173));
        // Collections are appended as objects, so StringBuilder calls their ToString, which for
        // lists, arrays and dictionaries gives the type name rather than the contents.
        sb.Append((object)GetTableNames());
        sb.Append(ResourceStrings.GetString(-1948786143));
        sb.Append(GetSourceBytes().ToString());
        sb.Append(ResourceStrings.GetString(-1948785713));
        sb.Append(GetBytesProcessed().ToString());
        sb.Append(ResourceStrings.GetString(-1948785679));
        sb.Append(GetBytesRemaining().ToString());
        sb.Append(ResourceStrings.GetString(-1948785772));
        sb.Append(GetBytesPerSecond().ToString());
        sb.Append(ResourceStrings.GetString(-1948785737));
        sb.Append(GetDataBytesPerSecond().ToString());
        sb.Append(ResourceStrings.GetString(-1948785844));
        sb.Append(GetRecordCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948785804));
        sb.Append(GetProcessedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948785896));
        sb.Append(GetExtractedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948785859));
        sb.Append(GetRecordsPerSecond().ToString());
        sb.Append(ResourceStrings.GetString(-1948786470));
        sb.Append(GetDataRecordsPerSecond().ToString());
        sb.Append(ResourceStrings.GetString(-1948786448));
        sb.Append((object)GetTableResults());
        sb.Append(ResourceStrings.GetString(-1948786533));
        sb.Append(GetEqualRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786500));
        sb.Append(GetAddedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786523));
        sb.Append(GetChangedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786616));
        sb.Append(GetDeletedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786573));
        sb.Append(GetFailedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786667));
        sb.Append(GetTotalRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786632));
        sb.Append((object)GetDataResults());
        sb.Append(ResourceStrings.GetString(-1948786212));
        sb.Append(GetDataEqualRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786233));
        sb.Append(GetDataAddedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786198));
        sb.Append(GetDataChangedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786289));
        sb.Append(GetDataDeletedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786260));
        sb.Append(GetDataFailedRecords().ToString());
        sb.Append(ResourceStrings.GetString(-1948786352));
        sb.Append((object)GetRecordsByTable());
        sb.Append(ResourceStrings.GetString(-1948786321));
        sb.Append((object)GetCountsByTable());
        sb.Append(ResourceStrings.GetString(-1948786428));
        sb.Append(GetOutputPath());
        sb.Append(ResourceStrings.GetString(-1948786387));
        sb.Append(ErrorMessage);
        sb.Append(ResourceStrings.GetString(-1948784933));
        sb.Append(HasAnyIssues().ToString());
        sb.Append(ResourceStrings.GetString(-1948784960));
        sb.Append(HasErrors().ToString());
        sb.Append(ResourceStrings.GetString(-1948784924));
        sb.Append(HasWarnings().ToString());
        sb.Append(ResourceStrings.GetString(-1948785005));
        sb.Append(GetErrorCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948784967));
        sb.Append(GetWarningCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948784991));
        sb.Append(GetDistinctErrorCount().ToString());
        sb.Append(ResourceStrings.GetString(-1948785081));
        sb.Append(Details);
        sb.Append(ResourceStrings.GetString(-1948785048));
        sb.Append(GetRunId().ToString());
        sb.Append(ResourceStrings.GetString(-1948785122));
        sb.Append(GetRunUuid().ToString());
        sb.Append(ResourceStrings.GetString(-1948785138));
        sb.Append(GetProjectId().ToString());
        sb.Append(ResourceStrings.GetString(-1948785093));
        sb.Append(GetProjectUuid().ToString());
        sb.Append(ResourceStrings.GetString(-1948785118));
        sb.Append(GetProjectVersion().ToString());
        sb.Append(ResourceStrings.GetString(-1948784695));
        sb.Append(GetScriptText());
        sb.Append(ResourceStrings.GetString(-1948784651));
        sb.Append(GetOperation().ToString());
        sb.Append(ResourceStrings.GetString(-1948784670));
        sb.Append(GetSummary());
        sb.Append(ResourceStrings.GetString(-1948784766));
        sb.Append(Tag);
        sb.Append(ResourceStrings.GetString(-1948784722));
        sb.Append(IsEnabled().ToString());
        sb.Append(ResourceStrings.GetString(-1948784808));
        sb.Append(GetPriority().ToString());
        sb.Append(ResourceStrings.GetString(-1948784830));
        sb.Append((object)GetConversionResults());

        // Always true, because members are always written.
        return true;
    }

    #region Record Operators

    /// <summary>
    /// Defined through == so the two operators always agree.
    /// </summary>
    public static bool operator !=(ProjectRunReport left, ProjectRunReport right) => !(left == right);

    /// <summary>
    /// Same reference, including both null, is equal; otherwise a null left side is unequal and a
    /// non-null one defers to Equals.
    /// </summary>
    public static bool operator ==(ProjectRunReport left, ProjectRunReport right)
    {
        return (object)left == right || left is not null && left.Equals(right);
    }

    /// <summary>
    /// Mixes every field the same way Equals compares them, so equal reports give equal hashes; the
    /// multiplication wraps silently in the default unchecked context.
    /// </summary>
    public override int GetHashCode()
    {
        // Seeds the hash with the equality contract type before folding in the fields.
        int hash = EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract());
        hash = hash * -1521134295 + EqualityComparer<ReplicationProjectType>.Default.GetHashCode(_projectType);
        hash = hash * -1521134295 + EqualityComparer<EngineType>.Default.GetHashCode(_sourceEngine);
        hash = hash * -1521134295 + EqualityComparer<EngineType>.Default.GetHashCode(_targetEngine);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(SourceName);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(TargetName);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ProjectLabel);
        hash = hash * -1521134295 + EqualityComparer<ProjectRunOutcome>.Default.GetHashCode(_runOutcome);
        hash = hash * -1521134295 + EqualityComparer<DateTime>.Default.GetHashCode(_startTime);
        hash = hash * -1521134295 + EqualityComparer<DateTime?>.Default.GetHashCode(_endTime);
        hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(_totalDuration);
        hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(_schemaDuration);
        hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(_dataDuration);
        hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(_cleanupDuration);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_sourceTableCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_totalTableCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_createTableCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_expectExistingCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_dataTableCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_successfulTableCount);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_errorTableCount);
        // Collection fields hash by reference, so two reports with equal contents in different
        // lists get different hashes.
        hash = hash * -1521134295 + EqualityComparer<List<QualifiedName>>.Default.GetHashCode(_tableNames);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_sourceBytes);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_bytesProcessed);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_bytesRemaining);
        hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(_bytesPerSecond);
        hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(_dataBytesPerSecond);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_recordCount);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_processedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_extractedRecords);
        hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(_recordsPerSecond);
        hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(_dataRecordsPerSecond);
        hash = hash * -1521134295 + EqualityComparer<RecordStatistics[]>.Default.GetHashCode(_tableResults);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_equalRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_addedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_changedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_deletedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_failedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_totalRecords);
        hash = hash * -1521134295 + EqualityComparer<RecordStatistics[]>.Default.GetHashCode(_dataResults);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_dataEqualRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_dataAddedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_dataChangedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_dataDeletedRecords);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_dataFailedRecords);
        hash = hash * -1521134295 + EqualityComparer<Dictionary<QualifiedName, long?[]>>.Default.GetHashCode(_recordsByTable);
        hash = hash * -1521134295 + EqualityComparer<Dictionary<QualifiedName, long?>>.Default.GetHashCode(_countsByTable);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_outputPath);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ErrorMessage);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_errorCount);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_warningCount);
        hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(_distinctErrorCount);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Details);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_runId);
        hash = hash * -1521134295 + EqualityComparer<Guid>.Default.GetHashCode(_runUuid);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_projectId);
        hash = hash * -1521134295 + EqualityComparer<Guid>.Default.GetHashCode(_projectUuid);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_projectVersion);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_scriptText);
        hash = hash * -1521134295 + EqualityComparer<ReplicationOperation>.Default.GetHashCode(_operation);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_summary);
        hash = hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Tag);
        hash = hash * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(_enabled);
        hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(_priority);
        hash = hash * -1521134295 + EqualityComparer<TransferStatistics[]>.Default.GetHashCode(_conversionResults);
        return hash;
    }

    /// <summary>
    /// A non-report or null argument becomes null through the as cast, and the typed Equals then
    /// returns false.
    /// </summary>
    public override bool Equals(object obj)
    {
        return Equals(obj as ProjectRunReport);
    }

    /// <summary>
    /// Value equality over every field in declaration order, with an early true for the same
    /// reference.
    /// </summary>
    public bool Equals(ProjectRunReport other)
    {
        // Lists, arrays and dictionaries are compared by reference, so a clone equals its source
        // while they share collections, and a report with copied but equal collections does not.
        return (object)this == other ||
            other is not null &&
            GetEqualityContract() == other.GetEqualityContract() &&
            EqualityComparer<ReplicationProjectType>.Default.Equals(_projectType, other._projectType) &&
            EqualityComparer<EngineType>.Default.Equals(_sourceEngine, other._sourceEngine) &&
            EqualityComparer<EngineType>.Default.Equals(_targetEngine, other._targetEngine) &&
            EqualityComparer<string>.Default.Equals(SourceName, other.SourceName) &&
            EqualityComparer<string>.Default.Equals(TargetName, other.TargetName) &&
            EqualityComparer<string>.Default.Equals(ProjectLabel, other.ProjectLabel) &&
            EqualityComparer<ProjectRunOutcome>.Default.Equals(_runOutcome, other._runOutcome) &&
            EqualityComparer<DateTime>.Default.Equals(_startTime, other._startTime) &&
            EqualityComparer<DateTime?>.Default.Equals(_endTime, other._endTime) &&
            EqualityComparer<TimeSpan>.Default.Equals(_totalDuration, other._totalDuration) &&
            EqualityComparer<TimeSpan>.Default.Equals(_schemaDuration, other._schemaDuration) &&
            EqualityComparer<TimeSpan>.Default.Equals(_dataDuration, other._dataDuration) &&
            EqualityComparer<TimeSpan>.Default.Equals(_cleanupDuration, other._cleanupDuration) &&
            EqualityComparer<int>.Default.Equals(_sourceTableCount, other._sourceTableCount) &&
            EqualityComparer<int>.Default.Equals(_totalTableCount, other._totalTableCount) &&
            EqualityComparer<int>.Default.Equals(_createTableCount, other._createTableCount) &&
            EqualityComparer<int>.Default.Equals(_expectExistingCount, other._expectExistingCount) &&
            EqualityComparer<int>.Default.Equals(_dataTableCount, other._dataTableCount) &&
            EqualityComparer<int>.Default.Equals(_successfulTableCount, other._successfulTableCount) &&
            EqualityComparer<int>.Default.Equals(_errorTableCount, other._errorTableCount) &&
            EqualityComparer<List<QualifiedName>>.Default.Equals(_tableNames, other._tableNames) &&
            EqualityComparer<long>.Default.Equals(_sourceBytes, other._sourceBytes) &&
            EqualityComparer<long>.Default.Equals(_bytesProcessed, other._bytesProcessed) &&
            EqualityComparer<long>.Default.Equals(_bytesRemaining, other._bytesRemaining) &&
            EqualityComparer<double>.Default.Equals(_bytesPerSecond, other._bytesPerSecond) &&
            EqualityComparer<double>.Default.Equals(_dataBytesPerSecond, other._dataBytesPerSecond) &&
            EqualityComparer<long>.Default.Equals(_recordCount, other._recordCount) &&
            EqualityComparer<long>.Default.Equals(_processedRecords, other._processedRecords) &&
            EqualityComparer<long>.Default.Equals(_extractedRecords, other._extractedRecords) &&
            EqualityComparer<double>.Default.Equals(_recordsPerSecond, other._recordsPerSecond) &&
            EqualityComparer<double>.Default.Equals(_dataRecordsPerSecond, other._dataRecordsPerSecond) &&
            EqualityComparer<RecordStatistics[]>.Default.Equals(_tableResults, other._tableResults) &&
            EqualityComparer<long>.Default.Equals(_equalRecords, other._equalRecords) &&
            EqualityComparer<long>.Default.Equals(_addedRecords, other._addedRecords) &&
            EqualityComparer<long>.Default.Equals(_changedRecords, other._changedRecords) &&
            EqualityComparer<long>.Default.Equals(_deletedRecords, other._deletedRecords) &&
            EqualityComparer<long>.Default.Equals(_failedRecords, other._failedRecords) &&
            EqualityComparer<long>.Default.Equals(_totalRecords, other._totalRecords) &&
            EqualityComparer<RecordStatistics[]>.Default.Equals(_dataResults, other._dataResults) &&
            EqualityComparer<long>.Default.Equals(_dataEqualRecords, other._dataEqualRecords) &&
            EqualityComparer<long>.Default.Equals(_dataAddedRecords, other._dataAddedRecords) &&
            EqualityComparer<long>.Default.Equals(_dataChangedRecords, other._dataChangedRecords) &&
            EqualityComparer<long>.Default.Equals(_dataDeletedRecords, other._dataDeletedRecords) &&
            EqualityComparer<long>.Default.Equals(_dataFailedRecords, other._dataFailedRecords) &&
            EqualityComparer<Dictionary<QualifiedName, long?[]>>.Default.Equals(_recordsByTable, other._recordsByTable) &&
            EqualityComparer<Dictionary<QualifiedName, long?>>.Default.Equals(_countsByTable, other._countsByTable) &&
            EqualityComparer<string>.Default.Equals(_outputPath, other._outputPath) &&
            EqualityComparer<string>.Default.Equals(ErrorMessage, other.ErrorMessage) &&
            EqualityComparer<long>.Default.Equals(_errorCount, other._errorCount) &&
            EqualityComparer<long>.Default.Equals(_warningCount, other._warningCount) &&
            EqualityComparer<long>.Default.Equals(_distinctErrorCount, other._distinctErrorCount) &&
            EqualityComparer<string>.Default.Equals(Details, other.Details) &&
            EqualityComparer<int>.Default.Equals(_runId, other._runId) &&
            EqualityComparer<Guid>.Default.Equals(_runUuid, other._runUuid) &&
            EqualityComparer<int>.Default.Equals(_projectId, other._projectId) &&
            EqualityComparer<Guid>.Default.Equals(_projectUuid, other._projectUuid) &&
            EqualityComparer<int>.Default.Equals(_projectVersion, other._projectVersion) &&
            EqualityComparer<string>.Default.Equals(_scriptText, other._scriptText) &&
            EqualityComparer<ReplicationOperation>.Default.Equals(_operation, other._operation) &&
            EqualityComparer<string>.Default.Equals(_summary, other._summary) &&
            EqualityComparer<string>.Default.Equals(Tag, other.Tag) &&
            EqualityComparer<bool>.Default.Equals(_enabled, other._enabled) &&
            EqualityComparer<int>.Default.Equals(_priority, other._priority) &&
            EqualityComparer<TransferStatistics[]>.Default.Equals(_conversionResults, other._conversionResults);
    }

    /// <summary>
    /// primitive clone - only duplicates direct properties (depth = 0).
    /// </summary>
    public ProjectRunReport Clone()
    {
        // Uses the copy constructor, so the clone shares the original's lists, arrays and
        // dictionaries.
        return new ProjectRunReport(this);
    }

    #endregion
}
