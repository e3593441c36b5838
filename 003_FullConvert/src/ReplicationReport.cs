/*
 * Collects the figures of one run in a mutable object that is filled in stages. The public
 * constructor seeds project, engine and table-count fields from a ReplicationProject3. Callers
 * then set timings through the setters, and once the run ends they call ApplyResults. ApplyResults
 * reads those timings to derive the outcome, message counts, error text, per-table totals and
 * rates from the engine's result maps. ToReportDictionary and ToReportDictionaryCore flatten the
 * state into string pairs, and the two Send methods attach those pairs to telemetry together with
 * project and run identifiers. Equality, hashing and Clone cover every field, with
 * collection-valued fields shared and compared by reference.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Meta;
using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Json;
using Util.Telemetry;
using Util.Telemetry.Events;
using Helper = Util.Helper;

/// <summary>
/// Every field is exposed through a getter and setter or a property, and no member validates the
/// values. Counts therefore stay consistent with one another only as far as the constructor and
/// ApplyResults set them.
/// </summary>
public sealed class ReplicationReport : IToReport, IEquatable<ReplicationReport>
{
	private ReplicationProjectType projectType;
	private EngineType targetEngine;
	private EngineType sourceEngine;
	private string? sourceDescription;
	private string? targetDescription;
	private string? projectLabel;
	private ReplicationEngine.ProjectRunOutcome runOutcome;
	private DateTime startTime;
	private DateTime? endTime;
	private TimeSpan dataCopyTime;
	private TimeSpan loadTime;
	private TimeSpan writeTime;
	private TimeSpan totalTime;
	private int selectedTableCount;
	private int totalTableCount;
	private int recreatedTableCount;
	private int expectExistingTableCount;
	private int manuallyMappedCount;
	private int successfulTableCount;
	private int failedTableCount;
	/// <summary>
	/// Starts as an empty list, so the getter returns a list even before ApplyResults replaces it
	/// with the names of the selected tables that have errors.
	/// </summary>
	private List<QualifiedName> erroredTableNames = new();
	private long bytesTotal;
	private long bytesProcessed;
	private long writeBytes;
	private double bytesPerSecond;
	private double writeBytesPerSecond;
	private long recordsTotal;
	private long recordsProcessed;
	private long writeTouchedRecords;
	private double recordsPerSecond;
	private double writeRecordsPerSecond;
	/// <summary>
	/// Read-side per-table statistics. ApplyResults fills it for conversion projects only with
	/// record-comparison tables that have source stats, and for replication projects with every
	/// table that has source stats.
	/// </summary>
	private TableStats[] tableStats = [];
	private long equalRecords;
	private long addedRecords;
	private long changedRecords;
	private long deletedRecords;
	private long failedRecords;
	private long comparedRecords;
	/// <summary>
	/// Target-side per-table statistics, filled by ApplyResults only for ReplicateAndValidate and SyncAndValidate
	/// operations of replication projects.
	/// </summary>
	private TableStats[] writeTableStats = [];
	private long writeEqualRecords;
	private long writeAddedRecords;
	private long writeChangedRecords;
	private long writeDeletedRecords;
	private long writeFailedRecords;
	/// <summary>
	/// Per-table arrays of nullable counts, added in key order by ApplyResults from the caller's
	/// perTableRecordsCounts map.
	/// </summary>
	private Dictionary<QualifiedName, long?[]> recordCountsByTable = new();
	/// <summary>
	/// Per-table nullable counts, added in key order by ApplyResults from the caller's recordCounts
	/// map.
	/// </summary>
	private Dictionary<QualifiedName, long?> countByTable = new();
	private string? ddlFilePath;
	private string? fatalError;
	private long errorCount;
	private long warningCount;
	private long distinctErrorCount;
	private string? errorDetails;
	private int runId;
	private Guid runUuid;
	private int projectId;
	private Guid projectUuid;
	private int sequenceNumber;
	private string? connectionLabel;
	private ReplicationEngine.ReplicationOperation operation;
	private string? sourcePath;
	private string? runNotes;
	private bool isIncremental;
	private int parallelDegree;
	/// <summary>
	/// Transfer statuses of tables that had one; for conversion projects ApplyResults sums them
	/// into RecordsProcessed and BytesProcessed.
	/// </summary>
	private TransferStatus[] conversionResults = [];

	/// <summary>
	/// Leaves every field at its default, with the collections empty from their initializers, for
	/// callers that fill the report through setters.
	/// </summary>
	public ReplicationReport()
	{
	}

	/// <summary>
	/// Seeds identity, engine and table-selection figures from the project; the outcome, counts and
	/// rates stay at defaults until ApplyResults runs.
	/// </summary>
	public ReplicationReport(int runId, ReplicationProject3 project, ReplicationEngine.ReplicationOperation operation)
	{
		SetRunId(runId);
		SetProjectId(project.GetProjectId());
		SetProjectUuid(project.GetProjectUuid());
		SetConnectionLabel(project.BuildEngineSummary());
		SetOperation(operation);
		SetIsIncremental(project.GetProjectSettings().DataCopying == ReplicationEngine.Options.DataCopying.Delta);
		// SequenceNumber takes the same value as runId, and nothing else in this class changes it
		// afterwards.
		SetSequenceNumber(runId);
		SetProjectType(project.Type);
		// Source engine and description come from GetFirstDatabase, target ones from
		// GetPrimaryDatabase. Each database getter is called twice: once for the engine type and
		// once for the description.
		SetSourceEngine(project.GetFirstDatabase().Engine.Type);
		SourceDescription = project.GetFirstDatabase().Description;
		SetTargetEngine(project.GetPrimaryDatabase().Engine.Type);
		TargetDescription = project.GetPrimaryDatabase().Description;
		// The label is looked up by project type, so SetProjectType has to run before this line or
		// the label would be built for the default type.
		ProjectLabel = GetProjectType().Description();
		// Materialized once, so the three Count calls and the Where below all work on the same
		// snapshot of the selection.
		var tables      = project.SelectedTables.ToArray();
		// SelectedTableCount comes from project.GetTableCount, while TotalTableCount is the
		// snapshot's length. GetOutcomeMessage and ApplyMessageCounts base their percentages and
		// success counts on TotalTableCount.
		SetSelectedTableCount(project.GetTableCount());
		SetTotalTableCount(tables.Length);
		SetManuallyMappedCount(tables.Count(o => o.ManuallyMapped));
		SetRecreatedTableCount(tables.Count(o => o.TableCreation == ReplicationEngine.Options.TableCreation.Recreate));
		SetExpectExistingTableCount(tables.Count(o => o.TableCreation == ReplicationEngine.Options.TableCreation.ExpectExisting));
		// Only tables whose GetTableOptions is non-null contribute, and a missing Records or Bytes
		// value adds 0. For example, options with Records 500, null and 200 give RecordsTotal 700.
		var withStats = tables.Where(o => o.GetTableOptions() is not null).Select(o => o.GetTableOptions()!).ToArray();
		RecordsTotal = withStats.Sum(o => o.Records ?? 0);
		BytesTotal   = withStats.Sum(o => o.Bytes ?? 0);
		// Statistics start as an empty array; ApplyResults replaces it once per-table figures
		// exist.
		SetTableStats([]);
		// Only a FetchDdl run records a DDL path. It is the project's script file when HasContent
		// finds text in it, otherwise a file with a resource-defined name inside
		// FileHelper.TempDirApp.
		if (GetOperation() == ReplicationEngine.ReplicationOperation.FetchDdl)
		{
			SetDdlFilePath(StringExtensions.HasContent(project.GetProjectSettings().Model.ScriptFileOption().Value) ? project.GetProjectSettings().Model.ScriptFileOption().Value : Path.Combine(FileHelper.TempDirApp, StringResources.GetString(-1029305301)));
		}
	}

	/// <summary>
	/// Copies every field one to one for Clone. Lists, arrays and dictionaries are assigned rather
	/// than duplicated, so the clone and the original share them, and a change made through one
	/// report's collection shows in the other.
	/// </summary>
	private ReplicationReport(ReplicationReport other)
	{
		projectType              = other.projectType;
		targetEngine             = other.targetEngine;
		sourceEngine             = other.sourceEngine;
		sourceDescription        = other.sourceDescription;
		targetDescription        = other.targetDescription;
		projectLabel             = other.projectLabel;
		runOutcome               = other.runOutcome;
		startTime                = other.startTime;
		endTime                  = other.endTime;
		dataCopyTime             = other.dataCopyTime;
		loadTime                 = other.loadTime;
		writeTime                = other.writeTime;
		totalTime                = other.totalTime;
		selectedTableCount       = other.selectedTableCount;
		totalTableCount          = other.totalTableCount;
		recreatedTableCount      = other.recreatedTableCount;
		expectExistingTableCount = other.expectExistingTableCount;
		manuallyMappedCount      = other.manuallyMappedCount;
		successfulTableCount     = other.successfulTableCount;
		failedTableCount         = other.failedTableCount;
		erroredTableNames        = other.erroredTableNames;
		bytesTotal               = other.bytesTotal;
		bytesProcessed           = other.bytesProcessed;
		writeBytes               = other.writeBytes;
		bytesPerSecond           = other.bytesPerSecond;
		writeBytesPerSecond      = other.writeBytesPerSecond;
		recordsTotal             = other.recordsTotal;
		recordsProcessed         = other.recordsProcessed;
		writeTouchedRecords      = other.writeTouchedRecords;
		recordsPerSecond         = other.recordsPerSecond;
		writeRecordsPerSecond    = other.writeRecordsPerSecond;
		tableStats               = other.tableStats;
		equalRecords             = other.equalRecords;
		addedRecords             = other.addedRecords;
		changedRecords           = other.changedRecords;
		deletedRecords           = other.deletedRecords;
		failedRecords            = other.failedRecords;
		comparedRecords          = other.comparedRecords;
		writeTableStats          = other.writeTableStats;
		writeEqualRecords        = other.writeEqualRecords;
		writeAddedRecords        = other.writeAddedRecords;
		writeChangedRecords      = other.writeChangedRecords;
		writeDeletedRecords      = other.writeDeletedRecords;
		writeFailedRecords       = other.writeFailedRecords;
		recordCountsByTable      = other.recordCountsByTable;
		countByTable             = other.countByTable;
		ddlFilePath              = other.ddlFilePath;
		fatalError               = other.fatalError;
		errorCount               = other.errorCount;
		warningCount             = other.warningCount;
		distinctErrorCount       = other.distinctErrorCount;
		errorDetails             = other.errorDetails;
		runId                    = other.runId;
		runUuid                  = other.runUuid;
		projectId                = other.projectId;
		projectUuid              = other.projectUuid;
		sequenceNumber           = other.sequenceNumber;
		connectionLabel          = other.connectionLabel;
		operation                = other.operation;
		sourcePath               = other.sourcePath;
		runNotes                 = other.runNotes;
		isIncremental            = other.isIncremental;
		parallelDegree           = other.parallelDegree;
		conversionResults        = other.conversionResults;
	}

	/// <summary>
	/// Seeds GetHashCode and is compared first in Equals. Because the class is sealed, it returns
	/// the same type for every instance.
	/// </summary>
	private Type GetReportType() => typeof(ReplicationReport);

	public ReplicationProjectType GetProjectType() => projectType;
	public void SetProjectType(ReplicationProjectType value) => projectType = value;
	public EngineType GetTargetEngine() => targetEngine;
	public void SetTargetEngine(EngineType value) => targetEngine = value;
	public EngineType GetSourceEngine() => sourceEngine;
	public void SetSourceEngine(EngineType value) => sourceEngine = value;

	public string? SourceDescription
	{
		get => sourceDescription;
		set => sourceDescription = value;
	}
	public string? TargetDescription
	{
		get => targetDescription;
		set => targetDescription = value;
	}
	public string? ProjectLabel
	{
		get => projectLabel;
		set => projectLabel = value;
	}

	public ReplicationEngine.ProjectRunOutcome GetRunOutcome() => runOutcome;
	public void SetRunOutcome(ReplicationEngine.ProjectRunOutcome value) => runOutcome = value;

	/// <summary>
	/// Builds the user-facing outcome sentence from resource strings, choosing the wording by
	/// GetRunOutcome.
	/// </summary>
	public string GetOutcomeMessage()
	{
		// The successful-table share comes from MathSimple.Div and is truncated by the int cast; a
		// quotient of 66.7 for 2 of 3 tables gives 66. It is computed for every outcome, though
		// only the HasErrors arm uses it.
		var percent = (int)MathSimple.Div(GetSuccessfulTableCount() * 100, GetTotalTableCount());
		// HasErrors combines the successful count, the pluralized total and the percent.
		// FatalError and ConnectionFailed wrap the FatalError text between two resource strings.
		// With no discard arm, an outcome value outside these five throws
		// SwitchExpressionException.
		return GetRunOutcome() switch
		{
			ReplicationEngine.ProjectRunOutcome.Perfect => StringResources.GetString(-1029305253),
			ReplicationEngine.ProjectRunOutcome.HasErrors => $"{StringResources.GetString(-1029305278)}{GetSuccessfulTableCount()}{StringResources.GetString(-1029305187)}{Helper.Pluralize(GetTotalTableCount(), StringResources.GetString(-1029261199))}{StringResources.GetString(-1029305204)}{percent}{StringResources.GetString(-1029305164)}",
			ReplicationEngine.ProjectRunOutcome.UserCanceled => StringResources.GetString(-1029305169),
			ReplicationEngine.ProjectRunOutcome.FatalError => StringResources.GetString(-1029305137) + FatalError + StringResources.GetString(-1029243975),
			ReplicationEngine.ProjectRunOutcome.ConnectionFailed => StringResources.GetString(-1029305119) + FatalError + StringResources.GetString(-1029243975)
		};
	}

	public DateTime GetStartTime() => startTime;
	public void SetStartTime(DateTime value) => startTime = value;
	public DateTime? GetEndTime() => endTime;
	public void SetEndTime(DateTime? value) => endTime = value;

	/// <summary>
	/// Serves as the divisor for conversion rates in ApplyResults and as the timing entry of
	/// ToReportDictionary for conversion operations. Set it before ApplyResults, since the rates
	/// read it then.
	/// </summary>
	public TimeSpan DataCopyTime
	{
		get => dataCopyTime;
		set => dataCopyTime = value;
	}

	/// <summary>
	/// LoadTime divides the read-side rates for replication projects and supplies the timing entry
	/// for data-validation operations. WriteTime divides the write rates for ReplicateAndValidate and
	/// SyncAndValidate and supplies the timing entry for replication operations.
	/// </summary>
	public TimeSpan GetLoadTime() => loadTime;
	public void SetLoadTime(TimeSpan value) => loadTime = value;
	public TimeSpan GetWriteTime() => writeTime;
	public void SetWriteTime(TimeSpan value) => writeTime = value;

	/// <summary>
	/// Reported by ToReportDictionaryCore as raw TotalSeconds, without the ToReport formatting used
	/// for the operation timing entry.
	/// </summary>
	public TimeSpan TotalTime
	{
		get => totalTime;
		set => totalTime = value;
	}

	public int GetSelectedTableCount() => selectedTableCount;
	public void SetSelectedTableCount(int value) => selectedTableCount = value;
	public int GetTotalTableCount() => totalTableCount;
	public void SetTotalTableCount(int value) => totalTableCount = value;
	public int GetRecreatedTableCount() => recreatedTableCount;
	public void SetRecreatedTableCount(int value) => recreatedTableCount = value;
	public int GetExpectExistingTableCount() => expectExistingTableCount;
	public void SetExpectExistingTableCount(int value) => expectExistingTableCount = value;
	public int GetManuallyMappedCount() => manuallyMappedCount;
	public void SetManuallyMappedCount(int value) => manuallyMappedCount = value;
	/// <summary>
	/// ApplyResults sets this to TotalTableCount minus FailedTableCount rather than counting
	/// successes directly.
	/// </summary>
	public int GetSuccessfulTableCount() => successfulTableCount;
	public void SetSuccessfulTableCount(int value) => successfulTableCount = value;
	public int GetFailedTableCount() => failedTableCount;
	public void SetFailedTableCount(int value) => failedTableCount = value;
	/// <summary>
	/// Returns the live list, not a copy, so callers that modify it change this report and any
	/// clone sharing it.
	/// </summary>
	public List<QualifiedName> GetErroredTableNames() => erroredTableNames;
	public void SetErroredTableNames(List<QualifiedName> value) => erroredTableNames = value;

	public long BytesTotal
	{
		get => bytesTotal;
		set => bytesTotal = value;
	}
	public long BytesProcessed
	{
		get => bytesProcessed;
		set => bytesProcessed = value;
	}

	public long GetWriteBytes() => writeBytes;
	public void SetWriteBytes(long value) => writeBytes = value;
	public double GetBytesPerSecond() => bytesPerSecond;
	public void SetBytesPerSecond(double value) => bytesPerSecond = value;
	public double GetWriteBytesPerSecond() => writeBytesPerSecond;
	public void SetWriteBytesPerSecond(double value) => writeBytesPerSecond = value;

	public long RecordsTotal
	{
		get => recordsTotal;
		set => recordsTotal = value;
	}
	public long RecordsProcessed
	{
		get => recordsProcessed;
		set => recordsProcessed = value;
	}

	public long GetWriteTouchedRecords() => writeTouchedRecords;
	public void SetWriteTouchedRecords(long value) => writeTouchedRecords = value;
	public double GetRecordsPerSecond() => recordsPerSecond;
	public void SetRecordsPerSecond(double value) => recordsPerSecond = value;
	public double GetWriteRecordsPerSecond() => writeRecordsPerSecond;
	public void SetWriteRecordsPerSecond(double value) => writeRecordsPerSecond = value;
	public TableStats[] GetTableStats() => tableStats;
	public void SetTableStats(TableStats[] value) => tableStats = value;
	public long GetEqualRecords() => equalRecords;
	public void SetEqualRecords(long value) => equalRecords = value;
	public long GetAddedRecords() => addedRecords;
	public void SetAddedRecords(long value) => addedRecords = value;
	public long GetChangedRecords() => changedRecords;
	public void SetChangedRecords(long value) => changedRecords = value;
	public long GetDeletedRecords() => deletedRecords;
	public void SetDeletedRecords(long value) => deletedRecords = value;
	public long GetFailedRecords() => failedRecords;
	public void SetFailedRecords(long value) => failedRecords = value;
	public long GetComparedRecords() => comparedRecords;
	public void SetComparedRecords(long value) => comparedRecords = value;
	public TableStats[] GetWriteTableStats() => writeTableStats;
	public void SetWriteTableStats(TableStats[] value) => writeTableStats = value;
	public long GetWriteEqualRecords() => writeEqualRecords;
	public void SetWriteEqualRecords(long value) => writeEqualRecords = value;
	public long GetWriteAddedRecords() => writeAddedRecords;
	public void SetWriteAddedRecords(long value) => writeAddedRecords = value;
	public long GetWriteChangedRecords() => writeChangedRecords;
	public void SetWriteChangedRecords(long value) => writeChangedRecords = value;
	public long GetWriteDeletedRecords() => writeDeletedRecords;
	public void SetWriteDeletedRecords(long value) => writeDeletedRecords = value;
	public long GetWriteFailedRecords() => writeFailedRecords;
	public void SetWriteFailedRecords(long value) => writeFailedRecords = value;
	/// <summary>
	/// Both getters return the live dictionaries that ApplyResults adds to, not copies.
	/// </summary>
	public Dictionary<QualifiedName, long?[]> GetRecordCountsByTable() => recordCountsByTable;
	public void SetRecordCountsByTable(Dictionary<QualifiedName, long?[]> value) => recordCountsByTable = value;
	public Dictionary<QualifiedName, long?> GetCountByTable() => countByTable;
	public void SetCountByTable(Dictionary<QualifiedName, long?> value) => countByTable = value;
	public string? GetDdlFilePath() => ddlFilePath;
	public void SetDdlFilePath(string? value) => ddlFilePath = value;

	public string? FatalError
	{
		get => fatalError;
		set => fatalError = value;
	}
	/// <summary>
	/// HasErrors is also true when FatalError has content but no errors were counted. For example,
	/// a failed run with ErrorCount 0 and a message gives HasErrors true but HasErrorCount false.
	/// </summary>
	public bool HasErrors => ErrorCount > 0 || FatalError.HasContent();
	public bool HasErrorCount() => ErrorCount > 0;
	public bool HasWarnings => GetWarningCount() > 0;
	public long ErrorCount
	{
		get => errorCount;
		set => errorCount = value;
	}

	public long GetWarningCount() => warningCount;
	public void SetWarningCount(long value) => warningCount = value;
	public long GetDistinctErrorCount() => distinctErrorCount;
	public void SetDistinctErrorCount(long value) => distinctErrorCount = value;

	public string? ErrorDetails
	{
		get => errorDetails;
		set => errorDetails = value;
	}

	/// <summary>
	/// Explicit IToReport implementation, reachable only through the interface, as
	/// SendRunFinishEvent does by casting. It starts from the core entries and adds one timing
	/// entry under the same key in whichever branch matches. Branches are tested as conversion,
	/// then replication, then validation, and only the first match adds anything, so an operation
	/// of none of these kinds gets no timing entry.
	/// </summary>
	Dictionary<string, string> IToReport.ToReportDictionary()
	{
		var r = ToReportDictionaryCore();
		if (OperationKind.HasConversion(GetOperation()))
		{
			// Seconds are passed through ToReport with argument 2 before they are stored as text.
			r.Add(StringResources.GetString(-1029304565), DataCopyTime.TotalSeconds.ToReport(2));
		}
		else if (OperationKind.HasReplication(GetOperation()))
		{
			// Replication reports the write-side added, changed, deleted and failed counts.
			// ApplyResults derives these only for ReplicateAndValidate and SyncAndValidate, so for other
			// replication operations they hold whatever the setters left, 0 by default.
			r.Add(StringResources.GetString(-1029304565), GetWriteTime().TotalSeconds.ToReport(2));
			r.AddIfNotZero(StringResources.GetString(-1029304520), GetEqualRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304536), GetWriteAddedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304488), GetWriteChangedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304502), GetWriteDeletedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304460), GetWriteFailedRecords());
		}
		else if (OperationKind.HasDataValidation(GetOperation()))
		{
			r.Add(StringResources.GetString(-1029304565), GetLoadTime().TotalSeconds.ToReport(2));
			// Data validation reports the read-side comparison counts that ApplyResults sums from
			// the source statistics.
			r.AddIfNotZero(StringResources.GetString(-1029304520), GetEqualRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304536), GetAddedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304488), GetChangedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304502), GetDeletedRecords())
			 .AddIfNotZero(StringResources.GetString(-1029304460), GetFailedRecords());
		}

		return r;
	}
	/// <summary>
	/// Builds the entries shared by ToReportDictionary and SendProjectTelemetry. Five pairs are
	/// always added, then counts, sizes and error text follow through the chained AddIfNotZero and
	/// AddIfHasContent helpers.
	/// </summary>
	private Dictionary<string, string> ToReportDictionaryCore()
	{
		var r = new Dictionary<string, string>();
		// These five go in unconditionally, so ProjectLabel is passed even when null. The start
		// time is converted by TelemetryHelper.SanitizeToString, with its result asserted
		// non-null.
		r.AddRange(new (string, string)[]
		{
			(StringResources.GetString(-1029304473), GetOperation().ToEnumMember()),
			(StringResources.GetString(-1029304425), ProjectLabel),
			(StringResources.GetString(-1029259466), GetRunOutcome().ToEnumMember()),
			(StringResources.GetString(-1029304448), $"{ErrorCount}"),
			(StringResources.GetString(-1029304398), TelemetryHelper.SanitizeToString(GetStartTime())!)
		});
		// In the Lite app FatalError and ErrorDetails are replaced with null before the helper
		// sees them, so their text never reaches the dictionary there. The error count in the
		// first block is still sent.
		r
		   .AddIfNotZero(StringResources.GetString(-1029304355), GetSelectedTableCount())
		   .AddIfNotZero(StringResources.GetString(-1029304371), GetTotalTableCount())
		   .AddIfNotZero(StringResources.GetString(-1029304324), GetRecreatedTableCount())
		   .AddIfNotZero(StringResources.GetString(-1029304337), GetExpectExistingTableCount())
		   .AddIfNotZero(StringResources.GetString(-1029304801), GetManuallyMappedCount())
		   .AddIfHasContent(StringResources.GetString(-1029304818), Helper.AppName == AppName.Lite ? null : FatalError)
		   .AddIfNotZero(StringResources.GetString(-1029304776), GetDistinctErrorCount())
		   .AddIfNotZero(StringResources.GetString(-1029304795), GetFailedTableCount())
		   .AddIfHasContent(StringResources.GetString(-1029304747), Helper.AppName == AppName.Lite ? null : ErrorDetails)
		   .AddIfNotZero(StringResources.GetString(-1029304764), RecordsTotal)
		   .AddIfNotZero(StringResources.GetString(-1029304710), RecordsProcessed)
		   .AddIfNotZero(StringResources.GetString(-1029304726), BytesTotal)
		   .AddIfNotZero(StringResources.GetString(-1029304678), BytesProcessed)
		   .AddIfNotZero(StringResources.GetString(-1029304700), TotalTime.TotalSeconds);
		return r;
	}
	/// <summary>
	/// Sets the telemetry service's project context from this report's four identifiers, then sends
	/// only the core entries as a ToolSummary event, without the operation-specific timing and
	/// record counts.
	/// </summary>
	public void SendProjectTelemetry()
	{
		TelemetrySvc.SetupContextProject(GetProjectId(), GetProjectUuid(), GetRunId(), GetRunUuid());
		var report = ToReportDictionaryCore();
		TelemetrySvc.Send(TelemetryEventType.Analytics, report);
	}
	/// <summary>
	/// Sends a RunFinishEvent that carries project type, engine codes and descriptions, start and
	/// end times, and the full IToReport dictionary. Unlike SendProjectTelemetry, it leaves
	/// TelemetrySvc's shared context as it is.
	/// </summary>
	public void SendRunFinishEvent(DateTime? started, Func<TelemetryEvent, bool, Task>? onResult)
	{
		var telemetry = new RunFinishEvent(GetProjectType().ToEnumMember(),
		                                      BaseEngine.CodeFromType(GetSourceEngine()), SourceDescription,
		                                      BaseEngine.CodeFromType(GetTargetEngine()), TargetDescription);
		// The callback, which may be null, is handed to the event unchanged.
		telemetry.OnResult = onResult;
		// The start time comes from the caller's started argument, not from GetStartTime, and
		// either time may be null when passed to SanitizeToString.
		telemetry.Data.Add(StringResources.GetString(-1029304649), TelemetryHelper.SanitizeToString(started));
		telemetry.Data.Add(StringResources.GetString(-1029304666), TelemetryHelper.SanitizeToString(GetEndTime()));
		telemetry.Data.AddRange(((IToReport)this).ToReportDictionary());
		// The with expression gives this event its own copy of the service context with the four
		// identifiers replaced, so other events keep the shared context.
		telemetry.Context = TelemetrySvc.Context with
		{
			ProjectId   = GetProjectId(),
			ProjectUuid = GetProjectUuid(),
			RunId       = GetRunId(),
			RunUuid     = GetRunUuid()
		};
		TelemetrySvc.Send(telemetry);
	}

	public int GetRunId() => runId;
	public void SetRunId(int value) => runId = value;
	public Guid GetRunUuid() => runUuid;
	public void SetRunUuid(Guid value) => runUuid = value;
	public int GetProjectId() => projectId;
	public void SetProjectId(int value) => projectId = value;
	public Guid GetProjectUuid() => projectUuid;
	public void SetProjectUuid(Guid value) => projectUuid = value;
	public int GetSequenceNumber() => sequenceNumber;
	public void SetSequenceNumber(int value) => sequenceNumber = value;
	public string? GetConnectionLabel() => connectionLabel;
	public void SetConnectionLabel(string? value) => connectionLabel = value;
	public ReplicationEngine.ReplicationOperation GetOperation() => operation;
	public void SetOperation(ReplicationEngine.ReplicationOperation value) => operation = value;
	public string? GetSourcePath() => sourcePath;
	public void SetSourcePath(string? value) => sourcePath = value;

	public string? RunNotes
	{
		get => runNotes;
		set => runNotes = value;
	}

	public bool GetIsIncremental() => isIncremental;
	public void SetIsIncremental(bool value) => isIncremental = value;
	public int GetParallelDegree() => parallelDegree;
	public void SetParallelDegree(int value) => parallelDegree = value;
	public TransferStatus[] GetConversionResults() => conversionResults;
	public void SetConversionResults(TransferStatus[] value) => conversionResults = value;

	/// <summary>
	/// Derives the summary once a run has ended. The three local steps run in order: outcome, then
	/// message counts, which need the TotalTableCount set by the constructor, then table
	/// statistics, which read DataCopyTime, LoadTime and WriteTime, so those must already be set.
	/// Per-table counts are then added in key order to the existing dictionaries rather than
	/// replacing them.
	/// </summary>
	public void ApplyResults(ResultTuple result, ReplicationEngine.ProgressStage? stage, TableReplicationConfig[] tables, IDictionary<QualifiedName, MessageCollection> errorTables, IDictionary<QualifiedName, MessageCollection> warningTables, IDictionary<QualifiedName, long?> recordCounts, IDictionary<QualifiedName, long?[]> perTableRecordsCounts)
	{
		ApplyOutcome();
		ApplyMessageCounts();
		ApplyTableStatistics();
		GetCountByTable().AddRange(recordCounts.OrderBy(o => o.Key));
		GetRecordCountsByTable().AddRange(perTableRecordsCounts.OrderBy(o => o.Key));
		// ErroredTableNames is replaced with the names of every table in the tables argument whose
		// GetIsSelected is true and whose name is a key of errorTables.
		SetErroredTableNames(tables.Where(o => o.GetIsSelected() && errorTables.ContainsKey(o.Name)).Select(o => o.Name).ToList());

		// Cancellation is checked before failure, so a cancelled result becomes UserCanceled even
		// when Failed is also set; both cases keep the result's ErrorMessage in FatalError. A
		// failure during the Connecting stage becomes ConnectionFailed, and any other stage, null
		// included, gives FatalError.
		void ApplyOutcome()
		{
			if (result.Cancelled)
			{
				SetRunOutcome(ReplicationEngine.ProjectRunOutcome.UserCanceled);
				FatalError = result.ErrorMessage;
				return;
			}
			if (result.Failed)
			{
				FatalError = result.ErrorMessage;
				SetRunOutcome(stage == ReplicationEngine.ProgressStage.Connecting ? ReplicationEngine.ProjectRunOutcome.ConnectionFailed : ReplicationEngine.ProjectRunOutcome.FatalError);
				return;
			}
			// Any entry in errorTables, even one keyed by QualifiedName.Empty, makes the outcome
			// HasErrors; only an empty map gives Perfect.
			SetRunOutcome(errorTables.Any() ? ReplicationEngine.ProjectRunOutcome.HasErrors : ReplicationEngine.ProjectRunOutcome.Perfect);
		}

		// Error and warning totals sum each collection's Length, and distinct errors sum
		// CountDistinct. Entries under QualifiedName.Empty count toward ErrorCount but are left
		// out of FailedTableCount; for example, 10 tables with error keys A, B and Empty give 2
		// failed and 8 successful.
		void ApplyMessageCounts()
		{
			ErrorCount = errorTables.Sum(o => o.Value.Length);
			SetDistinctErrorCount(errorTables.Sum(o => o.Value.CountDistinct));
			SetWarningCount(warningTables.Sum(o => o.Value.Length));
			SetFailedTableCount(errorTables.Keys.Count(o => o != QualifiedName.Empty));
			// Nothing clamps this subtraction, so more non-empty error keys than TotalTableCount
			// gives a negative successful count.
			SetSuccessfulTableCount(GetTotalTableCount() - GetFailedTableCount());

			// ErrorDetails gains text for at most five tables in key order and at most three
			// messages per table. Each added line begins with a newline, so the text starts with
			// one even when ErrorDetails was null. The text is appended to any existing
			// ErrorDetails, not reset first.
			var i = 0;
			foreach (var error in errorTables.OrderBy(o => o.Key))
			{
				// Incrementing before the test lets five entries through and breaks on the sixth.
				if (++i > 5) break;

				// A heading line is written only for keys with content, so messages under an empty
				// key appear without one.
				if (error.Key.HasContent()) ErrorDetails = ErrorDetails + Environment.NewLine + StringResources.GetString(-1029306408) + error.Key + StringResources.GetString(-1029306423);

				var j = 0;
				foreach (var o in error.Value.Messages)
				{
					// j numbers the listed messages 1 to 3 in the text and stops when it reaches
					// 4.
					if (++j > 3) break;
					// Each line holds the message number, then the entry's Value and its Key,
					// separated by resource strings.
					ErrorDetails = ErrorDetails + Environment.NewLine + StringResources.GetString(-1029306432) + j + StringResources.GetString(-1029262523) + o.Value + StringResources.GetString(-1029306377) + o.Key;
				}
			}
		}

		// Chooses its branch by project type, while ToReportDictionary chooses by operation.
		// Conversion returns early, so a type for which both HasConversion and HasReplication hold
		// takes only the conversion path.
		void ApplyTableStatistics()
		{
			if (ReplicationProjectTypeExtensions.HasConversion(GetProjectType()))
			{
				// Only tables whose status has a transfer status contribute, and their processed
				// records and bytes are summed from this array.
				SetConversionResults(tables.Where(o => o.Status.TableStatusResult() is not null).Select(o => o.Status.TableStatusResult()!).ToArray());
				RecordsProcessed = GetConversionResults().Sum(o => o.RecordsProcessed);
				BytesProcessed   = GetConversionResults().Sum(o => o.BytesProcessed);
				// Each rate is the quotient from MathSimple.Div, rounded up by Math.Ceiling and
				// cut to int before being stored as a double. A quotient of 333.3 is therefore
				// stored as 334.
				SetRecordsPerSecond((int)Math.Ceiling(MathSimple.Div(RecordsProcessed, DataCopyTime.TotalSeconds)));
				SetBytesPerSecond((int)Math.Ceiling(MathSimple.Div(BytesProcessed, DataCopyTime.TotalSeconds)));
				// Here TableStats keeps only tables that use RecordComparison validation and have
				// source stats; the null test also drops null entries of the array.
				SetTableStats(tables.Where(o => o is not null && o.GetDataValidation() == ReplicationEngine.Options.DataValidation.RecordComparison && o.GetSourceStats() is not null).Select(o => o.GetSourceStats()!).ToArray());
				return;
			}
			if (ReplicationProjectTypeExtensions.HasReplication(GetProjectType()))
			{
				// Replication keeps source stats for every table that has them, and the processed
				// totals and comparison counts below are all summed from that one array.
				SetTableStats(tables.Where(o => o.GetSourceStats() is not null).Select(o => o.GetSourceStats()!).ToArray());

				RecordsProcessed = GetTableStats().Sum(o => o.RecordsProcessed);
				BytesProcessed   = GetTableStats().Sum(o => o.BytesProcessed);
				// Read-side rates for replication divide by LoadTime, using the same
				// round-up-then-int step as the conversion branch.
				SetRecordsPerSecond((int)Math.Ceiling(MathSimple.Div(RecordsProcessed, GetLoadTime().TotalSeconds)));
				SetBytesPerSecond((int)Math.Ceiling(MathSimple.Div(BytesProcessed, GetLoadTime().TotalSeconds)));
				SetEqualRecords(GetTableStats().Sum(o => o.EqualRecords));
				SetAddedRecords(GetTableStats().Sum(o => o.AddedRecords));
				SetChangedRecords(GetTableStats().Sum(o => o.ChangedRecords));
				SetDeletedRecords(GetTableStats().Sum(o => o.DeletedRecords));
				SetFailedRecords(GetTableStats().Sum(o => o.FailedRecords));
				// ComparedRecords sums added, changed, deleted and failed while leaving out equal
				// records. For example, 5, 2, 1 and 0 give 8 whatever EqualRecords holds.
				SetComparedRecords(GetAddedRecords() + GetChangedRecords() + GetDeletedRecords() + GetFailedRecords());

				// Write-side figures are derived only for these two operations; for every other
				// operation they keep their earlier values.
				if (GetOperation() is ReplicationEngine.ReplicationOperation.ReplicateAndValidate or ReplicationEngine.ReplicationOperation.SyncAndValidate)
				{
					// Copies each table's source EqualRecords onto its target stats object,
					// changing the TableStats instances the tables hold, before the write
					// statistics are gathered from them.
					tables.Where(o => o.GetSourceStats() is not null && o.GetTargetStats() is not null)
					      .ForEach(o => o.GetTargetStats()!.EqualRecords = o.GetSourceStats()!.EqualRecords);
					SetWriteEqualRecords(GetEqualRecords());

					SetWriteTableStats(tables.Where(o => o.GetTargetStats() is not null).Select(o => o.GetTargetStats()!).ToArray());
					SetWriteAddedRecords(GetWriteTableStats().Sum(o => o.AddedRecords));
					SetWriteChangedRecords(GetWriteTableStats().Sum(o => o.ChangedRecords));
					SetWriteDeletedRecords(GetWriteTableStats().Sum(o => o.DeletedRecords));
					SetWriteFailedRecords(GetWriteTableStats().Sum(o => o.FailedRecords));
					// Touched records leave out failed ones: 5 added, 2 changed, 1 deleted and 3
					// failed give 8.
					SetWriteTouchedRecords(GetWriteAddedRecords() + GetWriteChangedRecords() + GetWriteDeletedRecords());

					// Target bytes are added to BytesProcessed after BytesPerSecond was computed,
					// so that rate covers read bytes only. WriteBytesPerSecond divides just the
					// target bytes by WriteTime.
					var extra = GetWriteTableStats().Sum(o => o.BytesProcessed);
					BytesProcessed += extra;
					SetWriteBytesPerSecond((int)Math.Ceiling(MathSimple.Div(extra, GetWriteTime().TotalSeconds)));
					SetWriteRecordsPerSecond((int)Math.Ceiling(MathSimple.Div(GetWriteTouchedRecords(), GetWriteTime().TotalSeconds)));
				}
			}
		}
	}

	/// <summary>
	/// Builds a diagnostic string of every field: a resource prefix, the labelled values from
	/// AppendState, a space and a closing brace. AppendState always returns true, so the space is
	/// always added.
	/// </summary>
	public override string ToString()
	{
		var s = new StringBuilder(StringResources.GetString(-1029304617));
		s.Append(StringResources.GetString(-1029270013));
		if (AppendState(s))
		{
			s.Append(' ');
		}
		s.Append('}');
		return s.ToString();
	}

	/// <summary>
	/// Appends each field after its resource label in declaration order. Null strings and a null
	/// endTime append nothing. Lists, arrays and dictionaries are appended as objects, so they show
	/// the type name from their default ToString rather than their contents.
	/// </summary>
	private bool AppendState(StringBuilder s)
	{
		s.Append(StringResources.GetString(-1029304580));
		s.Append(GetProjectType().ToString());
		s.Append(StringResources.GetString(-1029304597));
		s.Append(GetTargetEngine().ToString());
		s.Append(StringResources.GetString(-1029306097));
		s.Append(GetSourceEngine().ToString());
		s.Append(StringResources.GetString(-1029306061));
		s.Append(SourceDescription);
		s.Append(StringResources.GetString(-1029306032));
		s.Append(TargetDescription);
		s.Append(StringResources.GetString(-1029305999));
		s.Append(ProjectLabel);
		s.Append(StringResources.GetString(-1029305954));
		s.Append(GetRunOutcome().ToString());
		s.Append(StringResources.GetString(-1029305973));
		s.Append(GetStartTime().ToString());
		s.Append(StringResources.GetString(-1029305930));
		s.Append(GetEndTime().ToString());
		s.Append(StringResources.GetString(-1029305949));
		s.Append(DataCopyTime.ToString());
		s.Append(StringResources.GetString(-1029305909));
		s.Append(GetLoadTime().ToString());
		s.Append(StringResources.GetString(-1029305879));
		s.Append(GetWriteTime().ToString());
		s.Append(StringResources.GetString(-1029306354));
		s.Append(TotalTime.ToString());
		s.Append(StringResources.GetString(-1029306315));
		s.Append(GetSelectedTableCount().ToString());
		s.Append(StringResources.GetString(-1029306273));
		s.Append(GetTotalTableCount().ToString());
		s.Append(StringResources.GetString(-1029306304));
		s.Append(GetRecreatedTableCount().ToString());
		s.Append(StringResources.GetString(-1029306262));
		s.Append(GetExpectExistingTableCount().ToString());
		s.Append(StringResources.GetString(-1029306230));
		s.Append(GetManuallyMappedCount().ToString());
		s.Append(StringResources.GetString(-1029306197));
		s.Append(GetSuccessfulTableCount().ToString());
		s.Append(StringResources.GetString(-1029306168));
		s.Append(GetFailedTableCount().ToString());
		s.Append(StringResources.GetString(-1029306132));
		s.Append((object)GetErroredTableNames());
		s.Append(StringResources.GetString(-1029305582));
		s.Append(BytesTotal.ToString());
		s.Append(StringResources.GetString(-1029305544));
		s.Append(BytesProcessed.ToString());
		s.Append(StringResources.GetString(-1029305566));
		s.Append(GetWriteBytes().ToString());
		s.Append(StringResources.GetString(-1029305529));
		s.Append(GetBytesPerSecond().ToString());
		s.Append(StringResources.GetString(-1029305504));
		s.Append(GetWriteBytesPerSecond().ToString());
		s.Append(StringResources.GetString(-1029305409));
		s.Append(RecordsTotal.ToString());
		s.Append(StringResources.GetString(-1029305433));
		s.Append(RecordsProcessed.ToString());
		s.Append(StringResources.GetString(-1029305397));
		s.Append(GetWriteTouchedRecords().ToString());
		s.Append(StringResources.GetString(-1029305362));
		s.Append(GetRecordsPerSecond().ToString());
		s.Append(StringResources.GetString(-1029305851));
		s.Append(GetWriteRecordsPerSecond().ToString());
		s.Append(StringResources.GetString(-1029305821));
		s.Append((object)GetTableStats());
		s.Append(StringResources.GetString(-1029305788));
		s.Append(GetEqualRecords().ToString());
		s.Append(StringResources.GetString(-1029305745));
		s.Append(GetAddedRecords().ToString());
		s.Append(StringResources.GetString(-1029305706));
		s.Append(GetChangedRecords().ToString());
		s.Append(StringResources.GetString(-1029305669));
		s.Append(GetDeletedRecords().ToString());
		s.Append(StringResources.GetString(-1029305636));
		s.Append(GetFailedRecords().ToString());
		s.Append(StringResources.GetString(-1029305658));
		s.Append(GetComparedRecords().ToString());
		s.Append(StringResources.GetString(-1029305621));
		s.Append((object)GetWriteTableStats());
		s.Append(StringResources.GetString(-1029307121));
		s.Append(GetWriteEqualRecords().ToString());
		s.Append(StringResources.GetString(-1029307088));
		s.Append(GetWriteAddedRecords().ToString());
		s.Append(StringResources.GetString(-1029307051));
		s.Append(GetWriteChangedRecords().ToString());
		s.Append(StringResources.GetString(-1029307016));
		s.Append(GetWriteDeletedRecords().ToString());
		s.Append(StringResources.GetString(-1029306977));
		s.Append(GetWriteFailedRecords().ToString());
		s.Append(StringResources.GetString(-1029307005));
		s.Append((object)GetRecordCountsByTable());
		s.Append(StringResources.GetString(-1029306920));
		s.Append((object)GetCountByTable());
		s.Append(StringResources.GetString(-1029306889));
		s.Append(GetDdlFilePath());
		s.Append(StringResources.GetString(-1029307362));
		s.Append(FatalError);
		s.Append(StringResources.GetString(-1029307388));
		s.Append(HasErrors.ToString());
		s.Append(StringResources.GetString(-1029307341));
		s.Append(HasErrorCount().ToString());
		s.Append(StringResources.GetString(-1029307305));
		s.Append(HasWarnings.ToString());
		s.Append(StringResources.GetString(-1029307268));
		s.Append(ErrorCount.ToString());
		s.Append(StringResources.GetString(-1029307286));
		s.Append(GetWarningCount().ToString());
		s.Append(StringResources.GetString(-1029307246));
		s.Append(GetDistinctErrorCount().ToString());
		s.Append(StringResources.GetString(-1029307216));
		s.Append(ErrorDetails);
		s.Append(StringResources.GetString(-1029307173));
		s.Append(GetRunId().ToString());
		s.Append(StringResources.GetString(-1029307191));
		s.Append(GetRunUuid().ToString());
		s.Append(StringResources.GetString(-1029307143));
		s.Append(GetProjectId().ToString());
		s.Append(StringResources.GetString(-1029307164));
		s.Append(GetProjectUuid().ToString());
		s.Append(StringResources.GetString(-1029306611));
		s.Append(GetSequenceNumber().ToString());
		s.Append(StringResources.GetString(-1029306566));
		s.Append(GetConnectionLabel());
		s.Append(StringResources.GetString(-1029306586));
		s.Append(GetOperation().ToString());
		s.Append(StringResources.GetString(-1029306547));
		s.Append(GetSourcePath());
		s.Append(StringResources.GetString(-1029306515));
		s.Append(RunNotes);
		s.Append(StringResources.GetString(-1029306471));
		s.Append(GetIsIncremental().ToString());
		s.Append(StringResources.GetString(-1029306485));
		s.Append(GetParallelDegree().ToString());
		s.Append(StringResources.GetString(-1029306451));
		s.Append((object)GetConversionResults());
		return true;
	}

	/// <summary>
	/// == is true for the same reference, including two nulls. Otherwise a non-null left side
	/// decides through Equals, and a null left side with a non-null right side is false.
	/// </summary>
	public static bool operator !=(ReplicationReport? a, ReplicationReport? b) => !(a == b);
	public static bool operator ==(ReplicationReport? a, ReplicationReport? b) => ReferenceEquals(a, b) || a is not null && a.Equals(b);

	/// <summary>
	/// Folds the type and every field, in declaration order, into one int by multiplying by a
	/// constant and adding each field's default hash; the int arithmetic wraps unless checked
	/// arithmetic is enabled. Null strings hash as 0 under the default comparer, and collection
	/// fields hash by reference, which matches Equals.
	/// </summary>
	public override int GetHashCode()
	{
		var hash = EqualityComparer<Type>.Default.GetHashCode(GetReportType());
		hash = hash * -1521134295 + EqualityComparer<ReplicationProjectType>.Default.GetHashCode(projectType);
		hash = hash * -1521134295 + EqualityComparer<EngineType>.Default.GetHashCode(targetEngine);
		hash = hash * -1521134295 + EqualityComparer<EngineType>.Default.GetHashCode(sourceEngine);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(sourceDescription!);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(targetDescription!);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(projectLabel!);
		hash = hash * -1521134295 + EqualityComparer<ReplicationEngine.ProjectRunOutcome>.Default.GetHashCode(runOutcome);
		hash = hash * -1521134295 + EqualityComparer<DateTime>.Default.GetHashCode(startTime);
		hash = hash * -1521134295 + EqualityComparer<DateTime?>.Default.GetHashCode(endTime);
		hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(dataCopyTime);
		hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(loadTime);
		hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(writeTime);
		hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(totalTime);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(selectedTableCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(totalTableCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(recreatedTableCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(expectExistingTableCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(manuallyMappedCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(successfulTableCount);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(failedTableCount);
		hash = hash * -1521134295 + EqualityComparer<List<QualifiedName>>.Default.GetHashCode(erroredTableNames);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(bytesTotal);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(bytesProcessed);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeBytes);
		hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(bytesPerSecond);
		hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(writeBytesPerSecond);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(recordsTotal);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(recordsProcessed);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeTouchedRecords);
		hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(recordsPerSecond);
		hash = hash * -1521134295 + EqualityComparer<double>.Default.GetHashCode(writeRecordsPerSecond);
		hash = hash * -1521134295 + EqualityComparer<TableStats[]>.Default.GetHashCode(tableStats);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(equalRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(addedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(changedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(deletedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(failedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(comparedRecords);
		hash = hash * -1521134295 + EqualityComparer<TableStats[]>.Default.GetHashCode(writeTableStats);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeEqualRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeAddedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeChangedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeDeletedRecords);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(writeFailedRecords);
		hash = hash * -1521134295 + EqualityComparer<Dictionary<QualifiedName, long?[]>>.Default.GetHashCode(recordCountsByTable);
		hash = hash * -1521134295 + EqualityComparer<Dictionary<QualifiedName, long?>>.Default.GetHashCode(countByTable);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(ddlFilePath!);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(fatalError!);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(errorCount);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(warningCount);
		hash = hash * -1521134295 + EqualityComparer<long>.Default.GetHashCode(distinctErrorCount);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(errorDetails!);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(runId);
		hash = hash * -1521134295 + EqualityComparer<Guid>.Default.GetHashCode(runUuid);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(projectId);
		hash = hash * -1521134295 + EqualityComparer<Guid>.Default.GetHashCode(projectUuid);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(sequenceNumber);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(connectionLabel!);
		hash = hash * -1521134295 + EqualityComparer<ReplicationEngine.ReplicationOperation>.Default.GetHashCode(operation);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(sourcePath!);
		hash = hash * -1521134295 + EqualityComparer<string?>.Default.GetHashCode(runNotes!);
		hash = hash * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(isIncremental);
		hash = hash * -1521134295 + EqualityComparer<int>.Default.GetHashCode(parallelDegree);
		hash = hash * -1521134295 + EqualityComparer<TransferStatus[]>.Default.GetHashCode(conversionResults);
		return hash;
	}
	/// <summary>
	/// The as cast gives null for any object that is not a ReplicationReport, so those compare
	/// unequal.
	/// </summary>
	public override bool Equals(object? a) => Equals(a as ReplicationReport);
	/// <summary>
	/// Compares every field with its default comparer. Lists, arrays and dictionaries compare by
	/// reference, so two reports holding equal contents in separate collections are unequal. A
	/// Clone shares them and stays equal until one of its fields is reassigned.
	/// </summary>
	public bool Equals(ReplicationReport? a) => ReferenceEquals(this, a) || (a is not null
		&& GetReportType() == a.GetReportType()
		&& EqualityComparer<ReplicationProjectType>.Default.Equals(projectType, a.projectType)
		&& EqualityComparer<EngineType>.Default.Equals(targetEngine, a.targetEngine)
		&& EqualityComparer<EngineType>.Default.Equals(sourceEngine, a.sourceEngine)
		&& EqualityComparer<string?>.Default.Equals(sourceDescription, a.sourceDescription)
		&& EqualityComparer<string?>.Default.Equals(targetDescription, a.targetDescription)
		&& EqualityComparer<string?>.Default.Equals(projectLabel, a.projectLabel)
		&& EqualityComparer<ReplicationEngine.ProjectRunOutcome>.Default.Equals(runOutcome, a.runOutcome)
		&& EqualityComparer<DateTime>.Default.Equals(startTime, a.startTime)
		&& EqualityComparer<DateTime?>.Default.Equals(endTime, a.endTime)
		&& EqualityComparer<TimeSpan>.Default.Equals(dataCopyTime, a.dataCopyTime)
		&& EqualityComparer<TimeSpan>.Default.Equals(loadTime, a.loadTime)
		&& EqualityComparer<TimeSpan>.Default.Equals(writeTime, a.writeTime)
		&& EqualityComparer<TimeSpan>.Default.Equals(totalTime, a.totalTime)
		&& EqualityComparer<int>.Default.Equals(selectedTableCount, a.selectedTableCount)
		&& EqualityComparer<int>.Default.Equals(totalTableCount, a.totalTableCount)
		&& EqualityComparer<int>.Default.Equals(recreatedTableCount, a.recreatedTableCount)
		&& EqualityComparer<int>.Default.Equals(expectExistingTableCount, a.expectExistingTableCount)
		&& EqualityComparer<int>.Default.Equals(manuallyMappedCount, a.manuallyMappedCount)
		&& EqualityComparer<int>.Default.Equals(successfulTableCount, a.successfulTableCount)
		&& EqualityComparer<int>.Default.Equals(failedTableCount, a.failedTableCount)
		&& EqualityComparer<List<QualifiedName>>.Default.Equals(erroredTableNames, a.erroredTableNames)
		&& EqualityComparer<long>.Default.Equals(bytesTotal, a.bytesTotal)
		&& EqualityComparer<long>.Default.Equals(bytesProcessed, a.bytesProcessed)
		&& EqualityComparer<long>.Default.Equals(writeBytes, a.writeBytes)
		&& EqualityComparer<double>.Default.Equals(bytesPerSecond, a.bytesPerSecond)
		&& EqualityComparer<double>.Default.Equals(writeBytesPerSecond, a.writeBytesPerSecond)
		&& EqualityComparer<long>.Default.Equals(recordsTotal, a.recordsTotal)
		&& EqualityComparer<long>.Default.Equals(recordsProcessed, a.recordsProcessed)
		&& EqualityComparer<long>.Default.Equals(writeTouchedRecords, a.writeTouchedRecords)
		&& EqualityComparer<double>.Default.Equals(recordsPerSecond, a.recordsPerSecond)
		&& EqualityComparer<double>.Default.Equals(writeRecordsPerSecond, a.writeRecordsPerSecond)
		&& EqualityComparer<TableStats[]>.Default.Equals(tableStats, a.tableStats)
		&& EqualityComparer<long>.Default.Equals(equalRecords, a.equalRecords)
		&& EqualityComparer<long>.Default.Equals(addedRecords, a.addedRecords)
		&& EqualityComparer<long>.Default.Equals(changedRecords, a.changedRecords)
		&& EqualityComparer<long>.Default.Equals(deletedRecords, a.deletedRecords)
		&& EqualityComparer<long>.Default.Equals(failedRecords, a.failedRecords)
		&& EqualityComparer<long>.Default.Equals(comparedRecords, a.comparedRecords)
		&& EqualityComparer<TableStats[]>.Default.Equals(writeTableStats, a.writeTableStats)
		&& EqualityComparer<long>.Default.Equals(writeEqualRecords, a.writeEqualRecords)
		&& EqualityComparer<long>.Default.Equals(writeAddedRecords, a.writeAddedRecords)
		&& EqualityComparer<long>.Default.Equals(writeChangedRecords, a.writeChangedRecords)
		&& EqualityComparer<long>.Default.Equals(writeDeletedRecords, a.writeDeletedRecords)
		&& EqualityComparer<long>.Default.Equals(writeFailedRecords, a.writeFailedRecords)
		&& EqualityComparer<Dictionary<QualifiedName, long?[]>>.Default.Equals(recordCountsByTable, a.recordCountsByTable)
		&& EqualityComparer<Dictionary<QualifiedName, long?>>.Default.Equals(countByTable, a.countByTable)
		&& EqualityComparer<string?>.Default.Equals(ddlFilePath, a.ddlFilePath)
		&& EqualityComparer<string?>.Default.Equals(fatalError, a.fatalError)
		&& EqualityComparer<long>.Default.Equals(errorCount, a.errorCount)
		&& EqualityComparer<long>.Default.Equals(warningCount, a.warningCount)
		&& EqualityComparer<long>.Default.Equals(distinctErrorCount, a.distinctErrorCount)
		&& EqualityComparer<string?>.Default.Equals(errorDetails, a.errorDetails)
		&& EqualityComparer<int>.Default.Equals(runId, a.runId)
		&& EqualityComparer<Guid>.Default.Equals(runUuid, a.runUuid)
		&& EqualityComparer<int>.Default.Equals(projectId, a.projectId)
		&& EqualityComparer<Guid>.Default.Equals(projectUuid, a.projectUuid)
		&& EqualityComparer<int>.Default.Equals(sequenceNumber, a.sequenceNumber)
		&& EqualityComparer<string?>.Default.Equals(connectionLabel, a.connectionLabel)
		&& EqualityComparer<ReplicationEngine.ReplicationOperation>.Default.Equals(operation, a.operation)
		&& EqualityComparer<string?>.Default.Equals(sourcePath, a.sourcePath)
		&& EqualityComparer<string?>.Default.Equals(runNotes, a.runNotes)
		&& EqualityComparer<bool>.Default.Equals(isIncremental, a.isIncremental)
		&& EqualityComparer<int>.Default.Equals(parallelDegree, a.parallelDegree)
		&& EqualityComparer<TransferStatus[]>.Default.Equals(conversionResults, a.conversionResults));

	/// <summary>
	/// Returns a new report through the private copy constructor; its collections remain shared
	/// with this one.
	/// </summary>
	public ReplicationReport Clone() => new(this);
}
