/*
 * Holds the start expression of an offset clause. The expression can be replaced after
 * construction, and each assignment links the new value to this node.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OffsetClause : AstNode
{
    private Expression start;

    public OffsetClause(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression Start
    {
        get => start;
        set
        {
            start = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OffsetClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Start != null)
            visitor.Visit(Start);
        base.AcceptChildren(ref visitor);
    }
}
