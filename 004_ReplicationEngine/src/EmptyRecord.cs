/*
 * A data-free class with value-style equality: any two non-null instances are equal because only
 * the fixed equality type is compared, the hash code is that type's hash, and ToString always
 * yields "EmptyRecord {}".
 */
#nullable enable
using System;
using System.Text;

using System.Collections.Generic;

using Meta;

public sealed class EmptyRecord : IEquatable<EmptyRecord>
{
    protected EmptyRecord(EmptyRecord original)
    {
    }

    public EmptyRecord() : base()
    {
    }

    protected Type GetEqualityType() => typeof(EmptyRecord);

    public override string ToString()
    {
        var sb = new StringBuilder($"{nameof(EmptyRecord)}");
        sb.Append(" {");
        if (AppendMembers(sb))
        {
            sb.Append(' ');
        }
        sb.Append('}');
        return sb.ToString();
    }
    protected bool AppendMembers(StringBuilder builder)
    {
        return false;
    }

    public static bool operator !=(EmptyRecord? left, EmptyRecord? right) => !(left == right);

    /// <summary>
    /// Null on both sides is equal through ReferenceEquals; a null left with a non-null right
    /// short-circuits to false before Equals is called.
    /// </summary>
    public static bool operator ==(EmptyRecord? left, EmptyRecord? right) => ReferenceEquals(left, right) || !(left is null) && left.Equals(right);

    public override int GetHashCode() => EqualityComparer<Type>.Default.GetHashCode(GetEqualityType());

    public override bool Equals(object? obj) => Equals(obj as EmptyRecord);

    public bool Equals(EmptyRecord? other) => ReferenceEquals(this, other) || !(other is null) && GetEqualityType() == other.GetEqualityType();

    public EmptyRecord Clone() => new EmptyRecord(this);
}
