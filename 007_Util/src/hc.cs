/*
 * Pairs a gj header with raw payload bytes, with record-style value equality, copying,
 * deconstruction and text output. Parse takes the header from gj.bhv and treats every byte after
 * header.Length as the payload. Equality compares headers with gj's default comparer but compares
 * payload arrays by reference. Two instances holding equal bytes in different arrays are therefore
 * unequal. The hash combines the same parts, so it stays consistent with Equals.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.CompilerServices;

internal sealed partial class hc : IEquatable<hc>
{
    /// <summary>
    /// The array is stored as given, never copied, so the getters, setters and clones all share it
    /// with the caller.
    /// </summary>
    private byte[] payload;

    public hc(gj header, byte[] payload)
    {
        this.bky = header;
        this.payload = payload;
    }

    /// <summary>
    /// This is a shallow copy: a clone shares both the header value and the payload array.
    /// </summary>
    protected hc(hc other)
    {
        this.bky = other.bky;
        this.payload = other.payload;
    }

    /// <summary>
    /// Equals requires equal contracts, and here the contract is always hc.
    /// </summary>
    protected Type GetEqualityContract()
    {
        return typeof(hc);
    }

    public gj GetHeader()
    {
        return this.bky;
    }

    public void SetHeader(gj header)
    {
        this.bky = header;
    }

    public byte[] GetPayload()
    {
        return this.payload;
    }

    public void SetPayload(byte[] value)
    {
        this.payload = value;
    }

    public static hc Parse(byte[] data)
    {
        gj header = gj.bhv(data);
        // The range slice allocates a new array from header.Length to the end. A Length greater
        // than data.Length throws ArgumentOutOfRangeException.
        byte[] array = data[(int)header.Length..];
        return new hc(header, array);
    }

    public override string ToString()
    {
        StringBuilder stringBuilder = new StringBuilder(ha.bkk(-1262929726));
        stringBuilder.Append(ha.bkk(-1262929707));
        // PrintMembers always returns true, so a space always precedes the closing brace.
        if (PrintMembers(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool PrintMembers(StringBuilder builder)
    {
        // This throws InsufficientExecutionStackException if nested ToString calls recurse too
        // deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ha.bkk(-1262929873));
        builder.Append((object)GetHeader());
        builder.Append(ha.bkk(-1262929857));
        // Appending a byte array as an object writes its type name, not its contents.
        builder.Append((object)GetPayload());
        return true;
    }

    public static bool operator !=(hc left, hc right)
    {
        return !(left == right);
    }

    public static bool operator ==(hc left, hc right)
    {
        // Two nulls compare equal; a null left operand equals only a null right operand.
        return (object)left == (object)right || ((object)left != null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        return ((EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<gj>.Default.GetHashCode(bky)) * -1521134295 + EqualityComparer<byte[]>.Default.GetHashCode(payload));
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as hc);
    }

    public bool Equals(hc other)
    {
        return (object)this == (object)other || ((object)other != null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<gj>.Default.Equals(bky, other.bky) && EqualityComparer<byte[]>.Default.Equals(payload, other.payload));
    }

    public hc Clone()
    {
        return new hc(this);
    }

    public void Deconstruct(out gj header, out byte[] payload)
    {
        header = GetHeader();
        payload = GetPayload();
    }
}
