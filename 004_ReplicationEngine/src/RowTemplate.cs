/// <summary>
/// Holds the parts of a key/value row query as six optional strings: key column, value column,
/// schema, table, filter and order. BuildStatement joins them into statement text. The fixed pieces
/// between the parts come from the resource table, so the strings held here fill only the variable
/// slots. Equality, hashing and ToString walk the same six fields after RecordType, and Clone
/// copies them into a new instance.
/// </summary>
public sealed class RowTemplate : IEquatable<RowTemplate?>
{
    private string? _keyColumn;
    private string? _valueColumn;
    private string? _schemaName;
    private string? _tableName;
    private string? _filterText;
    private string? _orderText;

    /// <summary>
    /// Copies all six strings. Strings are immutable, so the clone and the original share nothing
    /// that can change.
    /// </summary>
    protected RowTemplate(RowTemplate original)
    {
        _keyColumn = original._keyColumn;
        _valueColumn = original._valueColumn;
        _schemaName = original._schemaName;
        _tableName = original._tableName;
        _filterText = original._filterText;
        _orderText = original._orderText;
    }

    public RowTemplate()
    {
    }

    /// <summary>
    /// Constant for this sealed type. It seeds the hash and satisfies the type test in Equals.
    /// </summary>
    protected System.Type RecordType
    {
        get
        {
            return typeof(RowTemplate);
        }
    }

    public string? GetKeyColumn()
    {
        return _keyColumn;
    }

    public void SetKeyColumn(string? value)
    {
        _keyColumn = value;
    }

    public string? GetValueColumn()
    {
        return _valueColumn;
    }

    public void SetValueColumn(string? value)
    {
        _valueColumn = value;
    }

    public string? GetSchemaName()
    {
        return _schemaName;
    }

    public void SetSchemaName(string? value)
    {
        _schemaName = value;
    }

    public string? GetTableName()
    {
        return _tableName;
    }

    public void SetTableName(string? value)
    {
        _tableName = value;
    }

    public string? GetFilterText()
    {
        return _filterText;
    }

    public void SetFilterText(string? value)
    {
        _filterText = value;
    }

    public string? GetOrderText()
    {
        return _orderText;
    }

    public void SetOrderText(string? value)
    {
        _orderText = value;
    }

    public string BuildStatement()
    {
        // Every part is inserted as given, and a null part adds nothing, so the fixed pieces keep
        // their order even with empty slots. For example, with only the table set, the result is
        // the seven fixed pieces with the table name between the fourth and fifth.
        return $"{ResourceStrings.GetString(-1948832220)}{GetKeyColumn()}{ResourceStrings.GetString(-1948831802)}{GetValueColumn()}{ResourceStrings.GetString(-1948831845)}{GetSchemaName()}{ResourceStrings.GetString(-1948831834)}{GetTableName()}{ResourceStrings.GetString(-1948831884)}{GetFilterText()}{ResourceStrings.GetString(-1948831981)}{GetOrderText()}{ResourceStrings.GetString(-1948831955)}";
    }

    public override string ToString()
    {
        System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948832560));
        stringBuilder.Append(ResourceStrings.GetString(-1948799053));
        // AppendFields always returns true, so a space always comes before the closing brace.
        if (AppendFields(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool AppendFields(System.Text.StringBuilder stringBuilder)
    {
        // Throws instead of overflowing the stack if ToString calls nest too deeply.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        stringBuilder.Append(ResourceStrings.GetString(-1948832569));
        stringBuilder.Append(GetKeyColumn());
        stringBuilder.Append(ResourceStrings.GetString(-1948832531));
        stringBuilder.Append(GetValueColumn());
        stringBuilder.Append(ResourceStrings.GetString(-1948832613));
        stringBuilder.Append(GetSchemaName());
        stringBuilder.Append(ResourceStrings.GetString(-1948832583));
        stringBuilder.Append(GetTableName());
        stringBuilder.Append(ResourceStrings.GetString(-1948832607));
        stringBuilder.Append(GetFilterText());
        stringBuilder.Append(ResourceStrings.GetString(-1948832696));
        stringBuilder.Append(GetOrderText());
        return true;
    }

    public static bool operator !=(RowTemplate? left, RowTemplate? right)
    {
        return !(left == right);
    }

    public static bool operator ==(RowTemplate? left, RowTemplate? right)
    {
        return (object?)left == right || (left != null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        // Multiply-add over the type hash and the six strings in Equals order. Unset strings hash
        // as 0, so a template with every part null hashes only from the type and the multipliers.
        return (((((System.Collections.Generic.EqualityComparer<System.Type?>.Default.GetHashCode(RecordType) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_keyColumn!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_valueColumn!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_schemaName!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_tableName!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_filterText!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_orderText!);
    }

    public override bool Equals(System.Object? obj)
    {
        return Equals(obj as RowTemplate);
    }

    public bool Equals(RowTemplate? other)
    {
        // Strings compare ordinally and case-sensitively, so key columns that differ only in case
        // make two templates unequal.
        return (object?)this == other || ((object?)other != null && RecordType == other.RecordType && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_keyColumn, other._keyColumn) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_valueColumn, other._valueColumn) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_schemaName, other._schemaName) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_tableName, other._tableName) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_filterText, other._filterText) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_orderText, other._orderText));
    }

    public RowTemplate Clone()
    {
        // The copy matches every field, so it equals the original until one of them is changed.
        return new RowTemplate(this);
    }
}
