/*
 * A foreign key of one table as the planner carries it to the target: the constraint's source and
 * target names, the referenced table on both sides, the local and referenced columns on both sides,
 * the update and delete actions, and whether it references its own table. 004 has a record of this
 * name with another meaning; this one is 003's.
 */
#nullable disable

using Meta;
using Meta.Model;

public sealed class ColumnMapping(QualifiedName name)
{
    public QualifiedName Name { get; set; } = name;

    public QualifiedName TargetName { get; set; }

    public QualifiedName ForeignTableName { get; set; }

    public QualifiedName TargetForeignTableName { get; set; }

    public string[] SourceColumns { get; set; } = [];

    public string[] SourceForeignColumns { get; set; } = [];

    public string[] TargetColumns { get; set; } = [];

    public string[] TargetForeignColumns { get; set; } = [];

    public ForeignKeyAction TargetForeignKeyUpdateAction { get; set; }

    public ForeignKeyAction TargetForeignKeyDeleteAction { get; set; }

    public bool IsSelfReferencing { get; set; }
}
