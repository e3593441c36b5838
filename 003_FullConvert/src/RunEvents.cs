/*
 * The events that workers and the planner send through the report writer (StoreGateway) to the
 * ReplicationHandler and the ReplicationRunner during a run: a work item started (CompletionEvent),
 * the run finished (DelayRequest), metadata or DDL read from a database (ChangeNotice,
 * ValidationRequest), a table's counted rows (MappingSpec), a log line (ProgressInfo) and a
 * diagnostic (ErrorInfo).
 */
#nullable disable

using System;

using Meta;
using MetaAdapter.Base.Model;

using ReplicationEngine;
using ReplicationEngine.WorkItems.Metadata;

/// <summary>A worker took up the work item numbered Index. 004 has a class of this name with another meaning.</summary>
public sealed class CompletionEvent(Guid worker, int index)
{
    public Guid GetWorker() => worker;

    public int GetIndex() => index;
}

/// <summary>What a finished run reports: its number, operation, outcome, the project's state and how long it took.</summary>
public sealed class DelayRequest
{
    private int runNumber;
    private ReplicationOperation operation;
    private ProjectRunOutcome outcome;
    private string projectState;
    private TimeSpan elapsed;

    public int GetRunNumber() => runNumber;

    public void SetRunNumber(int value) => runNumber = value;

    public ReplicationOperation GetOperation() => operation;

    public void SetOperation(ReplicationOperation value) => operation = value;

    public ProjectRunOutcome GetOutcome() => outcome;

    public void SetOutcome(ProjectRunOutcome value) => outcome = value;

    public string GetProjectState() => projectState;

    public void SetProjectState(string value) => projectState = value;

    public TimeSpan GetElapsed() => elapsed;

    public void SetElapsed(TimeSpan value) => elapsed = value;
}

/// <summary>One section of a database's metadata read by a worker, for the runner to put on its model.</summary>
public sealed class ChangeNotice
{
    private string databaseName;
    private MetadataSection section;
    private SchemaModel[] schemas;
    private UserDataTypeModel[] userDataTypes;
    private SequenceModel[] sequences;
    private TableModel[] tables;
    private IndexInfoModel[] indexInfos;
    private FkInfoModel[] fkInfos;
    private IncrementInfo incrementInfo;
    private IndexDefinition distributionPolicy;

    /// <summary>True for the target (primary) database, false for the source named by GetDatabaseName.</summary>
    public bool IsTarget { get; set; }

    public string GetDatabaseName() => databaseName;

    public void SetDatabaseName(string value) => databaseName = value;

    public MetadataSection GetSection() => section;

    public void SetSection(MetadataSection value) => section = value;

    public SchemaModel[] GetSchemas() => schemas;

    public void SetSchemas(SchemaModel[] value) => schemas = value;

    public UserDataTypeModel[] GetUserDataTypes() => userDataTypes;

    public void SetUserDataTypes(UserDataTypeModel[] value) => userDataTypes = value;

    public SequenceModel[] GetSequences() => sequences;

    public void SetSequences(SequenceModel[] value) => sequences = value;

    public TableModel[] GetTables() => tables;

    public void SetTables(TableModel[] value) => tables = value;

    public IndexInfoModel[] GetIndexInfos() => indexInfos;

    public void SetIndexInfos(IndexInfoModel[] value) => indexInfos = value;

    public FkInfoModel[] GetFkInfos() => fkInfos;

    public void SetFkInfos(FkInfoModel[] value) => fkInfos = value;

    public IncrementInfo GetIncrementInfo() => incrementInfo;

    public void SetIncrementInfo(IncrementInfo value) => incrementInfo = value;

    public IndexDefinition GetDistributionPolicy() => distributionPolicy;

    public void SetDistributionPolicy(IndexDefinition value) => distributionPolicy = value;
}

/// <summary>A column that a trigger fills from a sequence, so it counts as incrementing.</summary>
public sealed class IncrementInfo(QualifiedName tableName, string columnName)
{
    public QualifiedName GetTableName() => tableName;

    public string GetColumnName() => columnName;
}

/// <summary>The views, procedures or functions read from one database.</summary>
public sealed class ValidationRequest
{
    private string databaseName;
    private DdlType ddlType;
    private ViewModel[] views = [];
    private ProcedureModel[] procedures = [];
    private FunctionModel[] functions = [];

    public bool IsTarget { get; set; }

    public string GetDatabaseName() => databaseName;

    public void SetDatabaseName(string value) => databaseName = value;

    public DdlType GetDdlType() => ddlType;

    public void SetDdlType(DdlType value) => ddlType = value;

    public ViewModel[] GetViews() => views;

    public void SetViews(ViewModel[] value) => views = value ?? [];

    public ProcedureModel[] GetProcedures() => procedures;

    public void SetProcedures(ProcedureModel[] value) => procedures = value ?? [];

    public FunctionModel[] GetFunctions() => functions;

    public void SetFunctions(FunctionModel[] value) => functions = value ?? [];
}

/// <summary>The rows counted in one partition of a table; partition 0 or 1 replaces the count, later ones add to it.</summary>
public sealed class MappingSpec(QualifiedName tableName, int partition, long recordCount)
{
    public QualifiedName GetTableName() => tableName;

    public int GetPartition() => partition;

    public long RecordCount => recordCount;
}

/// <summary>A line for the progress log, or for the history log when IsHistory is true.</summary>
public sealed class ProgressInfo
{
    private int sourceLevel;
    private int targetLevel;
    private bool isHistory;

    public QualifiedName ObjectName { get; set; }

    public string Message { get; set; }

    public string Details { get; set; }

    /// <summary>The statement the line is about; it is written as the details.</summary>
    public string Sql { get => Details; set => Details = value; }

    public int GetSourceLevel() => sourceLevel;

    public void SetSourceLevel(int value) => sourceLevel = value;

    public int GetTargetLevel() => targetLevel;

    public void SetTargetLevel(int value) => targetLevel = value;

    public bool IsHistory() => isHistory;

    public void SetIsHistory(bool value) => isHistory = value;
}

/// <summary>A diagnostic that goes to the debug log only.</summary>
public sealed class ErrorInfo(string processId, string message)
{
    public string ProcessId { get; } = processId;

    public string Message { get; } = message;
}
