/*
 * A Db2 named argument: the name and its string value.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Each setter accepts null, and AcceptChildren visits only the parts that are set.
/// </summary>
internal sealed class NamedPairNode : AstNode
{
    private IdentifierExpression _first;
    private StringLiteralNode _second;

    public NamedPairNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal IdentifierExpression First
    {
        get => _first;
        set
        {
            _first = value;
            // The new name becomes a child of this pair.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteralNode Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(NamedPairNode);

    /// <summary>
    /// The name is visited before its value, and then the base class's children follow, so a
    /// visitor meets the pair in written order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);

        base.AcceptChildren(ref visitor);
    }
}
