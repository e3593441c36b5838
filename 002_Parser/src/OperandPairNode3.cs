/*
 * Holds a pair of optional SimpleName operands, left and right, each reparented to this node when
 * assigned. AcceptChildren visits the left operand before the right, skipping either when null,
 * and then the base class children.
 */
using Parser.Base;

internal sealed class OperandPairNode3 : AstNode
{
    private SimpleName? _left;
    private SimpleName? _right;

    public OperandPairNode3(TextRange range) : base(range) { }

    [Child]
    internal SimpleName? Left
    {
        get => _left;
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322558274);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_left is not null) visitor.Visit(_left);
        if (_right is not null) visitor.Visit(_right);

        base.AcceptChildren(ref visitor);
    }
}
