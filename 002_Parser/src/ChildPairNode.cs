/*
 * Pairs an identifier with a data type, plus an enabled flag, as a tree node reported under the
 * name QueryExpressionType. Traversal visits Left and then Right, each only when set, then the
 * base class's children.
 */
using Parser.Base;

internal sealed class ChildPairNode : AstNode
{
    private bool _enabled;
    private IdentifierExpression _left;
    private DataTypeNode _right;

    public ChildPairNode(TextRange range)
        : base(range)
    {
    }

    /// <summary>
    /// The flag is a plain value rather than a child, so visitors never see it; read it through
    /// GetEnabled.
    /// </summary>
    internal bool GetEnabled() => _enabled;

    internal void SetEnabled(bool enabled) => _enabled = enabled;

    [Child]
    internal IdentifierExpression Left
    {
        get => _left;
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeNode Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }


    /// <inheritdoc/>
    public override string NodeName => "QueryExpressionType";

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Left is not null)
            visitor.Visit(this.Left);
        if (this.Right is not null)
            visitor.Visit(this.Right);
        base.AcceptChildren(ref visitor);
    }
}
