/*
 * A message that a worker or the planner raises during a run: its text, where it came from (the
 * source name and the stack trace), the table it concerns (its index in the run), the work item
 * that raised it and the run it belongs to. ReplicationRunner files it as an error (AlertMessage,
 * DerivedRecord) or a warning (ValueRecord).
 */
#nullable disable

public class AlertMessage
{
    private string sourceName;
    private string trace;
    private int? tableIndex;
    private int? workItemId;
    private int runNumber;

    public string Message { get; set; }

    public string GetSourceName() => sourceName;

    public void SetSourceName(string value) => sourceName = value;

    public string GetTrace() => trace;

    public void SetTrace(string value) => trace = value;

    public int? GetTableIndex() => tableIndex;

    public void SetTableIndex(int? value) => tableIndex = value;

    public int? GetWorkItemId() => workItemId;

    public void SetWorkItemId(int? value) => workItemId = value;

    public int GetRunNumber() => runNumber;

    public void SetRunNumber(int value) => runNumber = value;
}
