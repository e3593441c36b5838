/*
 * Immutable pair of a SQL expression and a text range, compared by value. Two instances are equal
 * when they have the same EqualityContract, nodes equal under the default comparer and equal
 * ranges. GetHashCode combines the same three parts, so equal instances hash alike. ToString
 * builds braced text from a resolved prefix and PrintMembers, Clone copies both fields through the
 * copy constructor, and Deconstruct splits the pair into node and range.
 */
#pragma warning disable nullable

internal sealed class ConcatenationOperator : global::System.IEquatable<ConcatenationOperator>
{
    private readonly global::SqlExpression _node;
    private readonly global::Parser.Base.TextRange _range;

    public ConcatenationOperator(global::SqlExpression node, global::Parser.Base.TextRange range)
    {
        _node = node;
        _range = range;
    }

    /// <summary>
    /// Copy constructor that Clone relies on, copying both fields as they are.
    /// </summary>
    protected ConcatenationOperator(ConcatenationOperator original)
    {
        _node = original._node;
        _range = original._range;
    }

    protected global::System.Type EqualityContract => typeof(ConcatenationOperator);

    public global::SqlExpression Node
    {
        get => _node;
        // The init accessors let an object initializer set the node or range only during
        // construction, and afterwards both backing fields are readonly.
        init => _node = value;
    }

    public global::Parser.Base.TextRange Range
    {
        get => _range;
        init => _range = value;
    }

    public override string ToString()
    {
        var builder = new global::System.Text.StringBuilder(global::StringResolver.GetString(-322595987));
        builder.Append(global::StringResolver.GetString(-322508424));
        if (PrintMembers(builder))
            builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }

    protected bool PrintMembers(global::System.Text.StringBuilder builder)
    {
        // Appending Node calls its ToString, so this throws InsufficientExecutionStackException
        // instead of overflowing the stack when printing a deeply nested expression.
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(global::StringResolver.GetString(-322596202));
        builder.Append((object)Node);
        builder.Append(global::StringResolver.GetString(-322512597));
        builder.Append(Range.ToString());
        return true;
    }

    public static bool operator !=(ConcatenationOperator left, ConcatenationOperator right) => !(left == right);
    /// <summary>
    /// Reference identity is checked first, so two nulls compare equal and a null left side never
    /// reaches Equals.
    /// </summary>
    public static bool operator ==(ConcatenationOperator left, ConcatenationOperator right) => (object)left == (object)right || (object)left != null && left.Equals(right);
    /// <summary>
    /// Each step multiplies the running hash by the constant and adds the next part's hash, so the
    /// order type, node, range matters, and a null node or range contributes through the default
    /// comparer without throwing.
    /// </summary>
    public override int GetHashCode() => (global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(EqualityContract) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::SqlExpression>.Default.GetHashCode(_node)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::Parser.Base.TextRange>.Default.GetHashCode(_range);
    public override bool Equals(object obj) => Equals(obj as ConcatenationOperator);

    public bool Equals(ConcatenationOperator other) => (object)this == (object)other || (object)other != null && EqualityContract == other.EqualityContract && global::System.Collections.Generic.EqualityComparer<global::SqlExpression>.Default.Equals(_node, other._node) && global::System.Collections.Generic.EqualityComparer<global::Parser.Base.TextRange>.Default.Equals(_range, other._range);

    public ConcatenationOperator Clone() => new ConcatenationOperator(this);
    public void Deconstruct(out global::SqlExpression node, out global::Parser.Base.TextRange range)
    {
        node = Node;
        range = Range;
    }
}
