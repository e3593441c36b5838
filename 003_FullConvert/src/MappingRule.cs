/*
 * Init-only record pairing source and target table names with a label and column mappings.
 */
using Meta;

public sealed record MappingRule
{
    public QualifiedName SourceName { get; init; }
    public QualifiedName TargetName { get; init; }
    public string Label { get; init; }
    public TableMapping2[] Columns { get; init; }
}
