/*
 * Defines a record type that adds no fields of its own: text output, hashing and equality all come
 * from RecordBase, and Clone copies through the protected copy constructor.
 */
using System;

public
    sealed class ReplicationRecord : RecordBase, IEquatable<ReplicationRecord>
{
    [global::System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
    protected ReplicationRecord(ReplicationRecord original) : base(original) {}

    public ReplicationRecord()
    {
    }

    /// <inheritdoc />
    protected override Type RecordType => typeof(ReplicationRecord);

    /// <inheritdoc />
    public override string ToString()
    {
        // The output is a type prefix and an opening part, then the base fields followed by a
        // space when any were written, then a closing brace.
        var builder = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948799788));
        builder.Append(ResourceStrings.GetString(-1948799053));

        if (AppendFields(builder))
        {
            builder.Append(' ');
        }

        builder.Append('}');
        return builder.ToString();
    }

    /// <inheritdoc />
    protected override bool
        AppendFields(global::System.Text.StringBuilder builder)
    {
        return base.AppendFields(builder);
    }

    /// <inheritdoc />
    public static bool operator !=(ReplicationRecord? left, ReplicationRecord? right)
    {
        return !(left == right);
    }

    /// <inheritdoc />
    public static bool operator ==(ReplicationRecord? left, ReplicationRecord? right)
    {
        // Two nulls compare equal, and a null on only one side is unequal without calling Equals.
        return left is null
            ? right is null
            : (object?)right is not null && left.Equals(right);
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as ReplicationRecord);
    }

    /// <inheritdoc />
    public sealed override bool Equals(RecordBase? other)
    {
        // Routing through Equals(object) casts other to ReplicationRecord, so a RecordBase of
        // another type arrives as null.
        return Equals((object?)other);
    }

    /// <inheritdoc />
    public bool Equals(ReplicationRecord? other)
    {
        // Because && binds before ||, this is true for the same reference, and in every other case
        // the base comparison decides.
        return (object?)other is not null && (object)this == other || base.Equals(other);
    }

    /// <inheritdoc />
    public override ReplicationRecord Clone()
    {
        return new ReplicationRecord(this);
    }
}
