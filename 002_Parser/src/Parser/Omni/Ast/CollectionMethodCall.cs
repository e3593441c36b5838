/*
 * Represents a statement that calls a collection method through a dot-chained expression with a
 * parameter list. Both are linked to this node when set and visited in that order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CollectionMethodCall(TextRange textRange) : Statement(textRange)
{
    [Child]
    public DotChainedExpression ChainedExpression { get; init { field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression[] Parameters { get; init { field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "CollectionMethodCall";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ChainedExpression is not null)
            visitor.Visit(ChainedExpression);

        if (Parameters is not null)
        {
            foreach (var c in Parameters)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
