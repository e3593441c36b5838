/*
 * Pairs a source table name with a target table name and an array of column name pairs, with
 * equality, hashing, printing and cloning. The two table names are compared through their default
 * equality comparer, but the column array only by reference, so mappings built with separate but
 * equal arrays are unequal. Clone copies references, so the clone shares the same column array.
 */
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class TableMapping2 : IEquatable<TableMapping2>
{
    private QualifiedName _sourceName;
    private QualifiedName _targetName;
    private QualifiedNamePair[] _columns;
    protected TableMapping2(TableMapping2 original)
    {
        _sourceName = original._sourceName;
        _targetName = original._targetName;
        // Shares the column array. Changing one element affects both instances, while SetColumns
        // on one instance replaces only its own array.
        _columns = original._columns;
    }
    public TableMapping2()
    {
    }
    protected Type GetEqualityContract()
    {
        return typeof(TableMapping2);
    }
    public QualifiedName GetSourceName()
    {
        return _sourceName;
    }
    public void SetSourceName(QualifiedName value)
    {
        _sourceName = value;
    }
    public QualifiedName GetTargetName()
    {
        return _targetName;
    }
    public void SetTargetName(QualifiedName value)
    {
        _targetName = value;
    }
    public QualifiedNamePair[] GetColumns()
    {
        return _columns;
    }
    public void SetColumns(QualifiedNamePair[] value)
    {
        _columns = value;
    }
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(ResourceStrings.GetString(-1948836259));
        builder.Append(ResourceStrings.GetString(-1948799053));
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append((object?)GetSourceName());
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append((object?)GetTargetName());
        builder.Append(ResourceStrings.GetString(-1948836283));
        // The array prints as its type name, not as its column pairs. A null array adds nothing.
        builder.Append((object?)GetColumns());
        return true;
    }
    public static bool operator !=(TableMapping2 left, TableMapping2 right)
    {
        return !(left == right);
    }
    public static bool operator ==(TableMapping2 left, TableMapping2 right)
    {
        // Two nulls are equal. A null left operand with a non-null right operand is unequal.
        return object.ReferenceEquals(left, right) || ((object)left != null && left.Equals(right));
    }
    public override int GetHashCode()
    {
        // Folds in the source name, the target name and then the column array's reference hash,
        // each by multiplying by the constant and adding. Overflow wraps.
        return ((EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(_sourceName)) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(_targetName)) * -1521134295 + EqualityComparer<QualifiedNamePair[]>.Default.GetHashCode(_columns);
    }
    public override bool Equals(object? obj)
    {
        return Equals(obj as TableMapping2);
    }
    public bool Equals(TableMapping2? other)
    {
        // Equal only when the contract matches, both names match, and the column arrays are the
        // same instance or both null.
        return object.ReferenceEquals(this, other) || ((object)other != null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<QualifiedName>.Default.Equals(_sourceName, other._sourceName) && EqualityComparer<QualifiedName>.Default.Equals(_targetName, other._targetName) && EqualityComparer<QualifiedNamePair[]>.Default.Equals(_columns, other._columns));
    }
    public TableMapping2 Clone()
    {
        return new TableMapping2(this);
    }
}
