/*
 * Value-equal record grouping a DdlType, an IsTarget flag and a Label.
 */
using ReplicationEngine.WorkItems.Metadata;

public sealed record DdlTargetKey
{
    public DdlType DdlType { get; set; }
    public bool IsTarget { get; init; }
    public string Label { get; set; }
}
