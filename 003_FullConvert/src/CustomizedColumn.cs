/*
 * One column of a table's mapping, written from its callers: the source column it comes
 * from (SourceColumn, and OriginalColumn as first read), whether it is selected, and the target-side
 * settings the user can change (name, type, precision, scale, nullability, default, identity). The
 * project file loads these (ReplicationProject.LoadMappedColumn/LoadCustomizedColumn), the table
 * mapping screen edits them, and the planner builds the target table from them. Comment, collation,
 * case sensitivity, character set, user type and compute expression come from the source column.
 */
#nullable disable

using Meta;
using Meta.Model;
using ReplicationEngine;

public sealed class CustomizedColumn
{
    public CustomizedColumn(string name)
    {
        Name = name;
    }

    public string Name { get; set; }

    public bool Selected { get; set; }

    /// <summary>Mapped for a source column; UserDefined for a column the user adds.</summary>
    public CustomizedColumnType Type { get; set; }

    /// <summary>The source column as the planner reads it (null for a user-defined column).</summary>
    public TableColumn SourceColumn { get; set; }

    /// <summary>The source column as first read from the source metadata.</summary>
    public TableColumn OriginalColumn { get; set; }

    /// <summary>The column as the target table gets it, set when the table is mapped to the target.</summary>
    public TableColumn TargetColumn { get; set; }

    public string TargetName { get; set; }

    public string TargetDataTypeName { get; set; }

    public string TargetArrayDataTypeName { get; set; }

    public int TargetPrecision { get; set; }

    public int TargetScale { get; set; }

    public bool TargetNotNull { get; set; }

    public string TargetDefault { get; set; }

    public bool TargetIncrementing { get; set; }

    public bool IsUserDefinedColumn() => Type == CustomizedColumnType.UserDefined;

    public string GetComment() => SourceColumn?.Comment;

    public string GetCollation() => SourceColumn?.Collation;

    public bool? GetCaseSpecific() => SourceColumn?.CaseSpecific;

    public string GetCharacterSet() => SourceColumn?.CharacterSet;

    public QualifiedName GetUserTypeName() => SourceColumn?.DataType?.UserTypeName;

    public string GetComputeExpression() => SourceColumn?.ComputeExpression;
}
