/*
 * Holds the settings for one table to compare or replicate: the source and target names, whether
 * it is enabled, the column types, names and ignored columns, the mappings, the comparison options
 * and the validation setting. Most fields change through Get and Set method pairs rather than
 * properties, so an instance can be changed after it is built even though it is a record. ToString
 * prints these values with the names of their accessors.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;

using Meta;
using Meta.Loader;

using ReplicationEngine.Options;

/// <summary>
/// Equality generated for the record compares every field, including those changed through Set
/// methods, and compares arrays by reference.
/// </summary>
public sealed record ReplicationSpec : IEquatable<ReplicationSpec>
{
    private DataValidation dataValidation;
    private bool enabled;
    private QualifiedName targetName;
    private ColumnType[] columnTypes = [];
    private string[] columnNames = [];
    private string[] ignoredColumns = [];
    /// <summary>
    /// Only the validation setting comes from the constructor; all the other values are set
    /// afterwards.
    /// </summary>
    public ReplicationSpec(DataValidation dataValidation) => this.dataValidation = dataValidation;
    public DataValidation GetDataValidation() => dataValidation;
    public void SetDataValidation(DataValidation a) => dataValidation = a;
    public bool GetEnabled() => enabled;
    public void SetEnabled(bool a) => enabled = a;
    public QualifiedName SourceName { get; set; }
    public QualifiedName GetTargetName() => targetName;
    public void SetTargetName(QualifiedName a) => targetName = a;
    public string Label { get; set; }
    public ColumnType[] GetColumnTypes() => columnTypes;
    public void SetColumnTypes(ColumnType[] a) => columnTypes = a;
    public string[] GetColumnNames() => columnNames;
    public void SetColumnNames(string[] a) => columnNames = a;
    public string[] GetIgnoredColumns() => ignoredColumns;
    public void SetIgnoredColumns(string[] a) => ignoredColumns = a;
    public LoaderColumnMappingSet ColumnMappings { get; set; }
    public ValueComparisonOptions ComparisonOptions { get; set; }

    public override string ToString()
    {
        var sb = new StringBuilder(nameof(ReplicationSpec));
        sb.Append(" { ");
        // PrintMembers always returns true, so a space always comes before the closing brace.
        if (PrintMembers(sb))
        {
            sb.Append(' ');
        }

        sb.Append('}');
        return sb.ToString();
    }
    /// <summary>
    /// Replaces the generated member printer so that the method-backed values are included,
    /// labelled with the accessor names, for example "GetEnabled = True".
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when the
        // printed values nest deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(nameof(GetDataValidation));
        builder.Append(" = ");
        builder.Append(GetDataValidation().ToString());
        builder.Append(", ");
        builder.Append(nameof(GetEnabled));
        builder.Append(" = ");
        builder.Append(GetEnabled().ToString());
        builder.Append(", ");
        builder.Append(nameof(SourceName));
        builder.Append(" = ");
        builder.Append(SourceName);
        builder.Append(", ");
        builder.Append(nameof(GetTargetName));
        builder.Append(" = ");
        builder.Append(GetTargetName());
        builder.Append(", ");
        builder.Append(nameof(Label));
        builder.Append(" = ");
        builder.Append(Label);
        builder.Append(", ");
        builder.Append(nameof(GetColumnTypes));
        builder.Append(" = ");
        // Append(object) on an array prints the array's type name, not its elements, and the same
        // holds for the two string arrays below.
        builder.Append(GetColumnTypes());
        builder.Append(", ");
        builder.Append(nameof(GetColumnNames));
        builder.Append(" = ");
        builder.Append(GetColumnNames());
        builder.Append(", ");
        builder.Append(nameof(GetIgnoredColumns));
        builder.Append(" = ");
        builder.Append(GetIgnoredColumns());
        builder.Append(", ");
        builder.Append(nameof(ColumnMappings));
        builder.Append(" = ");
        builder.Append(ColumnMappings);
        builder.Append(", ");
        builder.Append(nameof(ComparisonOptions));
        builder.Append(" = ");
        builder.Append(ComparisonOptions);
        return true;
    }

    /// <summary>
    /// Gives the same value as GetDataValidation, through an out parameter.
    /// </summary>
    public void ExportValidation(out DataValidation validation) => validation = GetDataValidation();
}
