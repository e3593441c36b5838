/*
 * Record type whose fields, hashing and value equality come from RecordBase. Clone copies through
 * the protected copy constructor, and ToString wraps the base fields in an AppSettings label.
 */
#pragma warning disable format

namespace FullConvertConsole;

#nullable enable
using System;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using Util;

public sealed class StatusRecord : RecordBase, IEquatable<StatusRecord>
{
    [SetsRequiredMembers]
    protected StatusRecord(StatusRecord original) : base(original) { }

    public StatusRecord() { }

    protected override Type RecordType => typeof(StatusRecord);

    public override string ToString()
    {
        var builder = new StringBuilder("AppSettings");
        builder.Append(" { ");

        // The space before the closing brace is added only when the base wrote fields, so a record
        // with no fields prints AppSettings { }.
        if (AppendFields(builder))
            builder.Append(' ');

        builder.Append('}');
        return builder.ToString();
    }

    protected override bool AppendFields(StringBuilder builder) => base.AppendFields(builder);

    public static bool operator !=(StatusRecord l, StatusRecord r) => !(l == r);
    /// <summary>
    /// Two nulls compare equal by reference; a null left side with a non-null right gives false
    /// without calling Equals.
    /// </summary>
    public static bool operator ==(StatusRecord l, StatusRecord r) => ReferenceEquals(l, r) || (l is not null && l.Equals(r));

    public override int GetHashCode() => base.GetHashCode();

    public override bool Equals(object? o) => Equals(o as StatusRecord);

    /// <summary>
    /// Goes through Equals(object), so a RecordBase that is not a StatusRecord reaches
    /// Equals(StatusRecord) as null.
    /// </summary>
    public sealed override bool Equals(RecordBase? o) => ((object?)this).Equals(o);

    public bool Equals(StatusRecord? o) => ReferenceEquals(this, o) || base.Equals(o);

    public override StatusRecord Clone() => new (this);
}
