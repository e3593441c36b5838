/*
 * Holds a name, a prefix and a suffix string as a mutable value with field-by-field equality.
 * Equals checks the runtime type, then name, prefix and suffix, and GetHashCode mixes the same
 * items. Two sets with equal strings can therefore stand in for each other as keys until a setter
 * changes one.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

public sealed class FileNameSet : IEquatable<FileNameSet> {
    private string _name;
    private string _prefix;
    private string _suffix;

    /// <summary>
    /// Assigns the string references as they are; Clone relies on it.
    /// </summary>
    protected FileNameSet(FileNameSet original) => (_name, _prefix, _suffix) = (original._name, original._prefix, original._suffix);

    public FileNameSet() { }

    protected Type EqualityContract() => typeof(FileNameSet);

    public string GetName() => _name;
    public void SetName(string value) => _name = value;
    public string GetPrefix() => _prefix;
    public void SetPrefix(string value) => _prefix = value;
    public string GetSuffix() => _suffix;
    public void SetSuffix(string value) => _suffix = value;

    public override string ToString() {
        StringBuilder output = new StringBuilder($"{{ {nameof(FileNameSet)}");
        output.Append(ResourceStrings.GetString(-1948799053));
        if (PrintMembers(output)) {output.Append(' ');}
        output.Append('}');
        return output.ToString();
    }

    /// <summary>
    /// Each member is written as a resource-supplied label followed by its value; a null value
    /// appends nothing.
    /// </summary>
    protected bool PrintMembers(StringBuilder builder) {
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append(ResourceStrings.GetString(-1948839298));
        builder.Append(GetName());
        builder.Append(ResourceStrings.GetString(-1948839318));
        builder.Append(GetPrefix());
        builder.Append(ResourceStrings.GetString(-1948839408));
        builder.Append(GetSuffix());

        return true;
    }

    public static bool operator !=(FileNameSet? lhs, FileNameSet? rhs) => !(lhs == rhs);

    /// <summary>
    /// Two nulls are equal; a null on only one side is unequal.
    /// </summary>
    public static bool operator ==(FileNameSet? lhs, FileNameSet? rhs) => (ReferenceEquals(lhs, rhs)) || (lhs is not null && lhs.Equals(rhs));

    /// <summary>
    /// Hashes combine with the multiplier -1521134295 in name, prefix, suffix order, and a null
    /// string hashes to 0 through the default comparer.
    /// </summary>
    public override int GetHashCode() =>
        (((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295)
          + EqualityComparer<string>.Default.GetHashCode(_name)) * -1521134295
          + EqualityComparer<string>.Default.GetHashCode(_prefix)) * -1521134295
        + EqualityComparer<string>.Default.GetHashCode(_suffix);

    public override bool Equals(object? obj) => Equals(obj as FileNameSet);

    /// <summary>
    /// The default string comparer makes these comparisons ordinal and case-sensitive.
    /// </summary>
    public bool Equals(FileNameSet? other) =>
        (ReferenceEquals(this, other))
     || (other is not null && EqualityContract() == other.EqualityContract()
                           && EqualityComparer<string>.Default.Equals(_name, other._name)
                           && EqualityComparer<string>.Default.Equals(_prefix, other._prefix)
                           && EqualityComparer<string>.Default.Equals(_suffix, other._suffix));

    public FileNameSet Clone() => new(this);
}
