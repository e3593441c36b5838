/// <summary>
/// Immutable record that pairs a work item's ordinal and kind with its result.
/// </summary>
public sealed record class WorkItemRecord(
    int Ordinal,
    ReplicationEngine.WorkItems.WorkItemType Kind,
    Util.ResultTuple Result
);
