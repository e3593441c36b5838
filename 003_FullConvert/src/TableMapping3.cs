/*
 * Record pairing source and target tables with a ForeignKeyModel array.
 */
using Meta;

public sealed record TableMapping3
{
    public QualifiedName SourceTable { get; set; }

    public QualifiedName TargetTable { get; set; }

    public ForeignKeyModel[] ColumnMappings { get; set; }
}
