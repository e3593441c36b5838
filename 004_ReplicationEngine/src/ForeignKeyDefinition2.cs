/*
 * A record describing one foreign key constraint: parent and child table and schema names, their
 * column arrays, the delete and update actions, and an extra column list. Every value is filled in
 * after construction through setter methods.
 */
using Meta;
using Meta.Model;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
///     外部キー制約の定義を表すレコード型
/// </summary>
public sealed record ForeignKeyDefinition2
{
    /// <summary>
    /// Unassigned fields keep their defaults, so the getters return null for names and arrays until
    /// set. Record equality compares these private fields, so for the three arrays two definitions
    /// match only when they hold the same array references, not merely the same elements.
    /// </summary>
    private QualifiedName parentTable;
    private QualifiedName parentSchema;
    private QualifiedName childTable;
    private QualifiedName childSchema;
    private string[] parentColumns;
    private string[] childColumns;
    private ForeignKeyAction onDeleteAction;
    private ForeignKeyAction onUpdateAction;
    private string[] includedColumns;

    public QualifiedName GetParentTable() => parentTable;

    public void SetParentTable(QualifiedName value) => parentTable = value;

    public QualifiedName GetParentSchema() => parentSchema;

    public void SetParentSchema(QualifiedName value) => parentSchema = value;

    public QualifiedName GetChildTable() => childTable;

    public void SetChildTable(QualifiedName value) => childTable = value;

    public QualifiedName GetChildSchema() => childSchema;

    public void SetChildSchema(QualifiedName value) => childSchema = value;

    public string[] GetParentColumns() => parentColumns;

    public void SetParentColumns(string[] value) => parentColumns = value;

    public string[] GetChildColumns() => childColumns;

    public void SetChildColumns(string[] value) => childColumns = value;

    public ForeignKeyAction GetOnDeleteAction() => onDeleteAction;

    public void SetOnDeleteAction(ForeignKeyAction value) => onDeleteAction = value;

    public ForeignKeyAction GetOnUpdateAction() => onUpdateAction;

    public void SetOnUpdateAction(ForeignKeyAction value) => onUpdateAction = value;

    public string[] GetIncludedColumns() => includedColumns;

    public void SetIncludedColumns(string[] value) => includedColumns = value;

    /// <summary>
    /// Replaces the record's default member printing so ToString lists each value through its
    /// getter, preceded by a resource-string label.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly exhausted, instead
        // of overflowing while printing deeply nested records.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append(GetParentTable());
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append(GetParentSchema());
        builder.Append(ResourceStrings.GetString(-1948842734));
        builder.Append(GetChildTable());
        builder.Append(ResourceStrings.GetString(-1948842708));
        builder.Append(GetChildSchema());
        builder.Append(ResourceStrings.GetString(-1948837172));
        builder.Append(GetParentColumns());
        builder.Append(ResourceStrings.GetString(-1948837131));
        builder.Append(GetChildColumns());
        builder.Append(ResourceStrings.GetString(-1948837227));
        builder.Append(GetOnDeleteAction().ToString());
        builder.Append(ResourceStrings.GetString(-1948837203));
        builder.Append(GetOnUpdateAction().ToString());
        builder.Append(ResourceStrings.GetString(-1948837307));
        builder.Append(GetIncludedColumns());
        return true;
    }
}
