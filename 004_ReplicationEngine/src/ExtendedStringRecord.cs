/*
 * Adds three things to RecordBase: a copy constructor, a conversion from ReplicationRecord, and
 * equality that only matches other ExtendedStringRecord instances. Hashing, field printing and the
 * compared values all come from the base. Clone goes through the copy constructor, and ToString
 * frames the base fields the same way StringRecord does.
 */
using System.Diagnostics.CodeAnalysis;
using System.Text;

public sealed class ExtendedStringRecord : RecordBase, IEquatable<ExtendedStringRecord>
{
    /// <summary>
    /// SetsRequiredMembers tells the compiler that this constructor satisfies any required members
    /// through the base copy, so Clone need not set them.
    /// </summary>
    [SetsRequiredMembers]
    protected ExtendedStringRecord(ExtendedStringRecord original) : base(original)
    {
    }

    public ExtendedStringRecord()
    {
    }

    protected override Type RecordType => typeof(ExtendedStringRecord);

    /// <summary>
    /// NotNullIfNotNull lets nullability analysis treat a non-null argument as giving a non-null
    /// result. A null source yields null; otherwise seven values are copied one by one into a fresh
    /// record.
    /// </summary>
    [return: NotNullIfNotNull("item")]
    public static implicit operator ExtendedStringRecord?(ReplicationRecord? item)
    {
        if (item is not null)
        {
            var record = new ExtendedStringRecord();
            record.SetSequenceNumber(item.GetSequenceNumber());
            record.SetMaxRows(item.GetMaxRows());
            record.SetSkipRows(item.GetSkipRows());
            record.SetTimeoutSeconds(item.GetTimeoutSeconds());
            record.SetLabel(item.GetLabel());
            record.Name = item.Name;
            record.SetDescription(item.GetDescription());
            return record;
        }

        return null;
    }

    public override string ToString()
    {
        var builder = new StringBuilder(ResourceStrings.GetString(-1948798671));
        builder.Append(ResourceStrings.GetString(-1948799053));
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }

        builder.Append('}');
        return builder.ToString();
    }

    protected override bool AppendFields(StringBuilder builder)
    {
        return base.AppendFields(builder);
    }

    public static bool operator !=(ExtendedStringRecord? left, ExtendedStringRecord? right)
    {
        return !(left == right);
    }

    public static bool operator ==(ExtendedStringRecord? left, ExtendedStringRecord? right)
    {
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as ExtendedStringRecord);
    }

    /// <summary>
    /// Routing through Equals(object) makes the as-cast reject a RecordBase of any other type,
    /// which returns false.
    /// </summary>
    public sealed override bool Equals(RecordBase? other)
    {
        return Equals((object?)other);
    }

    public bool Equals(ExtendedStringRecord? other)
    {
        // The base call is non-virtual, so it does not re-enter the sealed override above and
        // cannot loop.
        return ReferenceEquals(this, other) || base.Equals((RecordBase?)other);
    }

    public override ExtendedStringRecord Clone()
    {
        return new ExtendedStringRecord(this);
    }
}
