public sealed partial class StringRecord : IEquatable<StringRecord>
{
    /// <summary>
    /// Five independent name parts. Any of them may be null, and each getter returns the stored
    /// reference unchanged.
    /// </summary>
    private string? _catalog;
    private string? _schema;
    private string? _table;
    private string? _column;
    private string? _qualifier;

    /// <summary>
    /// Clone uses this copy constructor. Copying the five string references is enough because
    /// strings are immutable and each setter replaces a field rather than altering it, so later
    /// changes to a clone never show in the original.
    /// </summary>
    protected StringRecord(StringRecord original)
    {
        _catalog = original._catalog;
        _schema = original._schema;
        _table = original._table;
        _column = original._column;
        _qualifier = original._qualifier;
    }

    public StringRecord()
    {
    }

    /// <summary>
    /// Fixed type that is mixed into the hash and compared in Equals; the class is sealed, so both
    /// sides of a comparison always report the same type.
    /// </summary>
    protected Type ElementType => typeof(StringRecord);

    public string? GetCatalog()
    {
        return _catalog;
    }

    public void SetCatalog(string? value)
    {
        _catalog = value;
    }

    public string? GetSchema()
    {
        return _schema;
    }

    public void SetSchema(string? value)
    {
        _schema = value;
    }

    public string? GetTable()
    {
        return _table;
    }

    public void SetTable(string? value)
    {
        _table = value;
    }

    public string? GetColumn()
    {
        return _column;
    }

    public void SetColumn(string? value)
    {
        _column = value;
    }

    public string? GetQualifier()
    {
        return _qualifier;
    }

    public void SetQualifier(string? value)
    {
        _qualifier = value;
    }

    public static bool operator !=(StringRecord? left, StringRecord? right)
    {
        return !(left == right);
    }

    public static bool operator ==(StringRecord? left, StringRecord? right)
    {
        // The reference check first covers two nulls (true) and the same instance. A null left
        // with a non-null right gives false; otherwise the instance Equals decides.
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        // Folds each part into the running value by multiplying by the constant and adding that
        // part's hash. Null parts hash to zero, and overflow wraps silently under the default
        // unchecked context.
        return ((((EqualityComparer<Type>.Default.GetHashCode(ElementType) * -1521134295
                   + EqualityComparer<string?>.Default.GetHashCode(_catalog!)) * -1521134295
                  + EqualityComparer<string?>.Default.GetHashCode(_schema!)) * -1521134295
                 + EqualityComparer<string?>.Default.GetHashCode(_table!)) * -1521134295
                + EqualityComparer<string?>.Default.GetHashCode(_column!)) * -1521134295
               + EqualityComparer<string?>.Default.GetHashCode(_qualifier!);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as StringRecord);
    }

    public bool Equals(StringRecord? other)
    {
        // Parts compare with the default string comparer, which is ordinal and case-sensitive, so
        // tables "Orders" and "orders" are unequal while two null schemas match.
        return ReferenceEquals(this, other)
               || (other is not null
                   && ElementType == other.ElementType
                   && EqualityComparer<string?>.Default.Equals(_catalog, other._catalog)
                   && EqualityComparer<string?>.Default.Equals(_schema, other._schema)
                   && EqualityComparer<string?>.Default.Equals(_table, other._table)
                   && EqualityComparer<string?>.Default.Equals(_column, other._column)
                   && EqualityComparer<string?>.Default.Equals(_qualifier, other._qualifier));
    }

    public StringRecord Clone()
    {
        return new StringRecord(this);
    }
}
