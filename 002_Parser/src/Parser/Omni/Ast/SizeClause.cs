/*
 * Size specification node. Size is the amount expression and the only visited child. Unit is a
 * plain value for its unit that visitors do not reach.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class SizeClause(TextRange textRange) : AstNode(textRange)
{
    public SizeClauseUnit Unit { get; init; }

    [Child] public Expression Size { get; init { field = value; SetParent(value); } }

    public override string NodeName => nameof(SizeClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Size != null)
            visitor.Visit(Size);

        base.AcceptChildren(ref visitor);
    }
}
