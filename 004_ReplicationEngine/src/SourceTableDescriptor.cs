/*
 * A mutable table descriptor with value-style equality, hashing, cloning and text output over its
 * four fields: table name, label, retry count and enabled flag. Equality and the hash code read
 * every field, so changing one through a setter also changes the hash of an instance already
 * stored as a key.
 */
#nullable enable
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class SourceTableDescriptor : IEquatable<SourceTableDescriptor>
{
    private QualifiedName sourceTableName;
    /// <summary>
    /// Read-only after construction: the init accessor and the copy constructor are the only places
    /// that assign it.
    /// </summary>
    private readonly string label;
    private int retryCount;
    private bool enabled;

    /// <summary>
    /// Copies all four fields as they are; Clone relies on this.
    /// </summary>
    protected SourceTableDescriptor(SourceTableDescriptor original)
    {
        this.sourceTableName = original.sourceTableName;
        this.label = original.label;
        this.retryCount = original.retryCount;
        this.enabled = original.enabled;
    }

    /// <summary>
    /// Leaves the retry count at 0, enabled false and the label null.
    /// </summary>
    public SourceTableDescriptor() : base()
    {
    }

    protected Type GetEqualityType() => typeof(SourceTableDescriptor);

    public QualifiedName GetSourceTableName() => this.sourceTableName;

    public void SetSourceTableName(QualifiedName value) => this.sourceTableName = value;

    public string Label
    {
        get => this.label;
        init => this.label = value;
    }

    public int GetRetryCount() => this.retryCount;

    public void SetRetryCount(int value) => this.retryCount = value;

    public bool IsEnabled() => this.enabled;

    public void SetEnabled(bool value) => this.enabled = value;

    public override string ToString()
    {
        var sb = new StringBuilder($"{nameof(SourceTableDescriptor)}");
        sb.Append(" {");
        if (AppendMembers(sb))
        {
            sb.Append(' ');
        }
        sb.Append('}');
        return sb.ToString();
    }
    /// <summary>
    /// Returning true makes ToString add a space before the closing brace, giving text such as
    /// "SourceTableDescriptor { ColumnName = &lt;name&gt;, NativeDataTypeName = &lt;label&gt;,
    /// Length = 3, IdentityAttribute = True }".
    /// </summary>
    protected bool AppendMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when too little stack remains, rather than
        // overflowing while members are formatted.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("ColumnName = ");
        builder.Append(this.GetSourceTableName());
        builder.Append(", NativeDataTypeName = ");
        builder.Append(this.Label);
        builder.Append(", Length = ");
        builder.Append(this.GetRetryCount().ToString());
        builder.Append(", IdentityAttribute = ");
        builder.Append(this.IsEnabled().ToString());
        return true;
    }

    public static bool operator !=(SourceTableDescriptor? left, SourceTableDescriptor? right) => !(left == right);

    public static bool operator ==(SourceTableDescriptor? left, SourceTableDescriptor? right) => ReferenceEquals(left, right) || !(left is null) && left.Equals(right);

    /// <summary>
    /// Starts from the hash of the fixed equality type and folds in each field in turn, multiplying
    /// by the same constant and adding the next field's hash.
    /// </summary>
    public override int GetHashCode() => (((EqualityComparer<Type>.Default.GetHashCode(GetEqualityType()) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(this.sourceTableName)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.label)) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(this.retryCount)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(this.enabled);

    public override bool Equals(object? obj) => Equals(obj as SourceTableDescriptor);

    /// <summary>
    /// A null other is never equal; otherwise the equality type and all four fields must match.
    /// </summary>
    public bool Equals(SourceTableDescriptor? other) => ReferenceEquals(this, other) || !(other is null) && GetEqualityType() == other.GetEqualityType() && EqualityComparer<QualifiedName>.Default.Equals(this.sourceTableName, other.sourceTableName) && EqualityComparer<string>.Default.Equals(this.label, other.label) && EqualityComparer<int>.Default.Equals(this.retryCount, other.retryCount) && EqualityComparer<bool>.Default.Equals(this.enabled, other.enabled);

    public SourceTableDescriptor Clone() => new SourceTableDescriptor(this);
}
