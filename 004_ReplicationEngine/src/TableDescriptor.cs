/*
 * Holds one table's name, start and end index, alias, inclusion flag and filter, and compares
 * instances by value over all six fields. Equals, GetHashCode and the == operators read the same
 * fields plus the exact runtime type, so equal descriptors hash alike. Changing a field through a
 * setter after a descriptor is used as a dictionary or set key leaves it stored under its old
 * hash. Clone goes through the copy constructor, which is the only place besides the initializer
 * that sets the readonly alias.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class TableDescriptor : IEquatable<TableDescriptor> {
    /// <summary>
    /// Compared first in Equals and mixed into the hash; the class is sealed, so this is always
    /// TableDescriptor.
    /// </summary>
    protected Type EqualityContract => typeof(TableDescriptor);

    private QualifiedName _tableName;
    private int _startIndex;
    private int _endIndex;
    private string _alias;
    private bool _included;
    private string _filter;

    public QualifiedName GetTableName() => _tableName;
    public void SetTableName(QualifiedName value) => _tableName = value;
    public int GetStartIndex() => _startIndex;
    public void SetStartIndex(int value) => _startIndex = value;
    public int GetEndIndex() => _endIndex;
    public void SetEndIndex(int value) => _endIndex = value;
    public string Alias { get => _alias; set => _alias = value; }
    public bool IsIncluded() => _included;
    public void SetIncluded(bool value) => _included = value;
    public string GetFilter() => _filter;
    public void SetFilter(string value) => _filter = value;

    public TableDescriptor() { }

    public TableDescriptor(QualifiedName tableName, string alias) {
        SetTableName(tableName);
        Alias = alias;
    }

    /// <summary>
    /// Copies every field directly, including the readonly alias, so a clone equals its source
    /// until one of them is changed.
    /// </summary>
    protected TableDescriptor(TableDescriptor original) =>
        (_tableName, _startIndex, _endIndex, _alias, _included, _filter) = (original._tableName, original._startIndex, original._endIndex, original._alias, original._included, original._filter);

    public override string ToString() {
        StringBuilder output = new StringBuilder($"{{ {nameof(TableDescriptor)}");
        output.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always comes before the closing brace.
        if (PrintMembers(output)) {output.Append(' ');}
        output.Append('}');
        return output.ToString();
    }

    protected bool PrintMembers(StringBuilder builder) {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when
        // printing nests deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append($"FullName = {GetTableName()}");
        builder.Append($", Slice = {GetStartIndex().ToString()}");
        builder.Append($", Instance = {GetEndIndex().ToString()}");
        builder.Append($", Task = {Alias}");
        builder.Append($", Type2 = {IsIncluded().ToString()}");
        builder.Append($", ContextLabel = {GetFilter()}");

        return true;
    }

    public static bool operator !=(TableDescriptor? a, TableDescriptor? b) => !(a == b);

    /// <summary>
    /// The reference check makes two nulls equal; otherwise a null left side gives false and a
    /// non-null one defers to Equals.
    /// </summary>
    public static bool operator ==(TableDescriptor? a, TableDescriptor? b) => (ReferenceEquals(a, b)) || (a is not null && a.Equals(b));

    /// <summary>
    /// Each step multiplies the running hash by -1521134295 and adds the next field's hash in field
    /// order, so swapping two fields' values changes the result; overflow wraps in the default
    /// unchecked context.
    /// </summary>
    public override int GetHashCode() =>
        (((((((((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295)
               + EqualityComparer<QualifiedName>.Default.GetHashCode(_tableName)) * -1521134295)
              + EqualityComparer<int>.Default.GetHashCode(_startIndex)) * -1521134295)
            + EqualityComparer<int>.Default.GetHashCode(_endIndex)) * -1521134295)
          + EqualityComparer<string>.Default.GetHashCode(_alias)) * -1521134295)
        + EqualityComparer<bool>.Default.GetHashCode(_included)) * -1521134295)
      + EqualityComparer<string>.Default.GetHashCode(_filter);

    public override bool Equals(object? obj) => Equals(obj as TableDescriptor);

    public bool Equals(TableDescriptor? other) =>
        (ReferenceEquals(this, other))
     || (other is not null && EqualityContract == other.EqualityContract
                           && EqualityComparer<QualifiedName>.Default.Equals(_tableName, other._tableName)
                           && EqualityComparer<int>.Default.Equals(_startIndex, other._startIndex)
                           && EqualityComparer<int>.Default.Equals(_endIndex, other._endIndex)
                           && EqualityComparer<string>.Default.Equals(_alias, other._alias)
                           && EqualityComparer<bool>.Default.Equals(_included, other._included)
                           && EqualityComparer<string>.Default.Equals(_filter, other._filter));

    public TableDescriptor Clone() => new(this);
}
