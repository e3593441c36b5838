/*
 * What a view model asks of one engine run (TableReplicator): which program and licence run it,
 * how it runs (interactive or from the command line, workers, row limit, parallel scanning,
 * idempotent copy), which tables it takes, and the execution options that every work item carries.
 * The planner reads it back through GetStorage (the execution options), GetAppName (the program's
 * name, written at the head of the job log), GetTestTarget (test the target), GetTableSelection (the
 * table selection), GetTablesSelected (the tables named) and HasTablesSelected (whether any table
 * is named).
 */
using Meta;
using ReplicationEngine;
using Util;

public sealed class ConversionRequest
{
    private AppName appName;
    private bool isCommandLine;
    private bool isInteractive;
    private string licenseEmail;
    private int maxWorkers;
    private bool printSettings;
    private bool testTarget;
    private int rowLimit;
    private TableSelection tableSelection;
    private QualifiedName[] tablesSelected;
    private bool parallelScanner;
    private bool idempotentDataCopy;
    private ExecutionOptions executionOptions;
    private string label;

    public bool IsTrial { get; set; }

    /// <summary>Whether the run keeps its results (a mapping preview from the table screen does not).</summary>
    public bool StoreResults { get; set; } = true;

    public void SetAppName(AppName value) => appName = value;

    public AppName GetAppName() => appName;

    public void SetIsCommandLine(bool value) => isCommandLine = value;

    public void SetIsInteractive(bool value) => isInteractive = value;

    public void SetLicenseEmail(string value) => licenseEmail = value;

    public void SetMaxWorkers(int value) => maxWorkers = value;

    public void SetPrintSettings(bool value) => printSettings = value;

    public void SetTestTarget(bool value) => testTarget = value;

    public bool GetTestTarget() => testTarget;

    public void SetRowLimit(int value) => rowLimit = value;

    public void SetTableSelection(TableSelection value) => tableSelection = value;

    public TableSelection GetTableSelection() => tableSelection;

    /// <summary>Null when no explicit list was given.</summary>
    public void SetTablesSelected(QualifiedName[] value) => tablesSelected = value;

    public QualifiedName[] GetTablesSelected() => tablesSelected ?? [];

    public bool HasTablesSelected() => tablesSelected is { Length: > 0 };

    public void SetParallelScanner(bool value) => parallelScanner = value;

    public void SetIdempotentDataCopy(bool value) => idempotentDataCopy = value;

    public void SetExecutionOptions(ExecutionOptions value) => executionOptions = value;

    /// <summary>The execution options that the planner hands to every work item.</summary>
    public ExecutionOptions GetStorage() => executionOptions;

    public string GetLabel() => label;
}
