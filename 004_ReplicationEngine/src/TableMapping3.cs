/*
 * Pairs a source and a target qualified table name with a label and compares the triple by value.
 * Equals checks the runtime type, then source, target and label in that order, and GetHashCode
 * folds the same four items, so equal mappings hash the same. ToString wraps the PrintMembers
 * output in braces. Clone copies the three fields through the protected copy constructor.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class TableMapping3 : IEquatable<TableMapping3> {
    private QualifiedName _sourceName;
    private QualifiedName _targetName;
    private string _label;

    /// <summary>
    /// Used only by Clone; assigns the three fields as they stand.
    /// </summary>
    protected TableMapping3(TableMapping3 original) => (_sourceName, _targetName, _label) = (original._sourceName, original._targetName, original._label);

    public TableMapping3() { }

    protected Type EqualityContract() => typeof(TableMapping3);

    public QualifiedName GetSourceName() => _sourceName;
    public void SetSourceName(QualifiedName value) => _sourceName = value;
    public QualifiedName GetTargetName() => _targetName;
    public void SetTargetName(QualifiedName value) => _targetName = value;
    public string GetLabel() => _label;
    public void SetLabel(string value) => _label = value;

    public override string ToString() {
        StringBuilder output = new StringBuilder($"{{ {nameof(TableMapping3)}");
        output.Append(ResourceStrings.GetString(-1948799053));
        if (PrintMembers(output)) {output.Append(' ');}
        output.Append('}');
        return output.ToString();
    }

    /// <summary>
    /// Writes each member as a resource-supplied label followed by its value, in source, target,
    /// label order.
    /// </summary>
    protected bool PrintMembers(StringBuilder builder) {
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append(GetSourceName());
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append(GetTargetName());
        builder.Append(ResourceStrings.GetString(-1948837360));
        builder.Append(GetLabel());

        return true;
    }

    public static bool operator !=(TableMapping3? lhs, TableMapping3? rhs) => !(lhs == rhs);

    /// <summary>
    /// Two nulls are equal through ReferenceEquals; a null left side with a non-null right side
    /// gives false.
    /// </summary>
    public static bool operator ==(TableMapping3? lhs, TableMapping3? rhs) => (ReferenceEquals(lhs, rhs)) || (lhs is not null && lhs.Equals(rhs));

    /// <summary>
    /// Folds the type, source, target and label hashes with the multiplier -1521134295 in that
    /// order, matching the fields Equals checks.
    /// </summary>
    public override int GetHashCode() =>
        (((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295)
          + EqualityComparer<QualifiedName>.Default.GetHashCode(_sourceName)) * -1521134295
          + EqualityComparer<QualifiedName>.Default.GetHashCode(_targetName)) * -1521134295
        + EqualityComparer<string>.Default.GetHashCode(_label);

    public override bool Equals(object? obj) => Equals(obj as TableMapping3);

    public bool Equals(TableMapping3? other) =>
        (ReferenceEquals(this, other))
     || (other is not null && EqualityContract() == other.EqualityContract()
                           && EqualityComparer<QualifiedName>.Default.Equals(_sourceName, other._sourceName)
                           && EqualityComparer<QualifiedName>.Default.Equals(_targetName, other._targetName)
                           && EqualityComparer<string>.Default.Equals(_label, other._label));

    public TableMapping3 Clone() => new(this);
}
