/*
 * Holds a value-equality record of one SimpleName, a count, a flag and two SQL expressions.
 * Equality, hashing, ToString, Clone and Deconstruct all use these same five fields. Only Payload
 * is fixed after construction, apart from an init accessor; the other four can be changed through
 * setters. The equality and hash checks compare the two expressions with their default comparers.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class ValueRecord : IEquatable<ValueRecord>
{
    /// <summary>
    /// Readonly, so it can be set only by a constructor or by the init accessor in an object
    /// initializer.
    /// </summary>
    private readonly SimpleName                                        __payload;
    private int                                                        __count;
    private bool                                                       __enabled;
    private SqlExpression                                              __first;
    private SqlExpression                                              __second;

    public ValueRecord(SimpleName payload, int count, bool enabled, SqlExpression first, SqlExpression second)
    {
        this.__payload = payload;
        this.__count = count;
        this.__enabled = enabled;
        this.__first = first;
        this.__second = second;
    }

    /// <summary>
    /// Copies the field references, not the objects, so a clone shares the same SimpleName and
    /// expression instances with its source.
    /// </summary>
    protected ValueRecord(ValueRecord original)
    {
        this.__payload = original.__payload;
        this.__count = original.__count;
        this.__enabled = original.__enabled;
        this.__first = original.__first;
        this.__second = original.__second;
    }

    /// <summary>
    /// Fixed to typeof(ValueRecord); it seeds the hash and is the first term that Equals compares.
    /// </summary>
    protected Type EqualityType => typeof(ValueRecord);

    public SimpleName Payload
    {
        get { return this.__payload; }
        init { this.__payload = value; }
    }

    public int GetCount() => this.__count;
    public void SetCount(int value) => this.__count = value;
    public bool GetEnabled() => this.__enabled;
    public void SetEnabled(bool value) => this.__enabled = value;
    public SqlExpression GetFirst() => this.__first;
    public void SetFirst(SqlExpression value) => this.__first = value;
    public SqlExpression GetSecond() => this.__second;
    public void SetSecond(SqlExpression value) => this.__second = value;

    /// <summary>
    /// The output starts with two resolved strings, followed by each label and value pair, and ends
    /// with a space and a closing brace.
    /// </summary>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringResolver.GetString(-322618199));
        builder.Append(StringResolver.GetString(-322508424));
        if (this.AppendFields(builder)) builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }

    protected bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when nested
        // ToString calls on the payload or expressions recurse deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.GetString(-322509892)); builder.Append(this.Payload);
        builder.Append(StringResolver.GetString(-322464095)); builder.Append(this.GetCount().ToString());
        builder.Append(StringResolver.GetString(-322618155)); builder.Append(this.GetEnabled().ToString());
        builder.Append(StringResolver.GetString(-322618113)); builder.Append(this.GetFirst());
        builder.Append(StringResolver.GetString(-322618138)); builder.Append(this.GetSecond());
        // Always returns true, so ToString always adds the space before the closing brace.
        return true;
    }

    public static bool operator !=(ValueRecord left, ValueRecord right)
    {
        return !(left == right);
    }

    /// <summary>
    /// Two references to the same object, including two nulls, are equal; a null left operand with
    /// a non-null right is unequal; otherwise the result comes from Equals.
    /// </summary>
    public static bool operator ==(ValueRecord first, ValueRecord second)
    {
        return (object)first == (object)second || (object)first != null && first.Equals(second);
    }

    /// <summary>
    /// Starts from the type's hash and, for each field in turn, multiplies by -1521134295 and adds
    /// the field's hash, with overflow wrapping in the unchecked block. Because the setters change
    /// hashed fields, a record must not be modified while it serves as a dictionary key or set
    /// entry.
    /// </summary>
    public override int GetHashCode()
    {
        int hash = EqualityComparer<Type>.Default.GetHashCode(this.EqualityType);
        unchecked
        {
            hash = (hash * -1521134295) + EqualityComparer<SimpleName>.Default.GetHashCode(this.__payload);
            hash = (hash * -1521134295) + EqualityComparer<int>.Default.GetHashCode(this.__count);
            hash = (hash * -1521134295) + EqualityComparer<bool>.Default.GetHashCode(this.__enabled);
            hash = (hash * -1521134295) + EqualityComparer<SqlExpression>.Default.GetHashCode(this.__first);
            hash = (hash * -1521134295) + EqualityComparer<SqlExpression>.Default.GetHashCode(this.__second);
            return hash;
        }
    }

    public override bool Equals(object other)
    {
        // Any object that is not a ValueRecord becomes null through the as cast and so compares
        // unequal.
        return this.Equals(other as ValueRecord);
    }

    public bool Equals(ValueRecord other)
    {
        // Equal when both are the same reference, or when the other is non-null, has the same
        // EqualityType, and all five fields match under their default comparers.
        return (object)this == (object)other || (object)other != null && this.EqualityType == other.EqualityType && EqualityComparer<SimpleName>.Default.Equals(this.__payload, other.__payload) && EqualityComparer<int>.Default.Equals(this.__count, other.__count) && EqualityComparer<bool>.Default.Equals(this.__enabled, other.__enabled) && EqualityComparer<SqlExpression>.Default.Equals(this.__first, other.__first) && EqualityComparer<SqlExpression>.Default.Equals(this.__second, other.__second);
    }

    public ValueRecord Clone()
    {
        return new ValueRecord(this);
    }

    /// <summary>
    /// Allows positional deconstruction such as var (p, c, e, f, s) = record, in constructor
    /// parameter order.
    /// </summary>
    public void Deconstruct(out SimpleName payload, out int count, out bool enabled, out SqlExpression first, out SqlExpression second)
    {
        payload = this.Payload;
        count = this.GetCount();
        enabled = this.GetEnabled();
        first = this.GetFirst();
        second = this.GetSecond();
    }
}
