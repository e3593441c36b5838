/*
 * Procedural simple CASE statement built on BaseCaseStatement. It holds a condition expression, a
 * selector and an array of SimpleCaseWhenThen branches.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SimpleCaseStatement(TextRange textRange) : BaseCaseStatement(textRange)
{
    [Child] public Expression Condition { get; init { field = value; SetParent(value); } }

    [Child] public Expression Selector { get; init { field = value; SetParent(value); } }

    [Child] public SimpleCaseWhenThen[] WhenThens { get; init { field = value; SetParents(value); } }

    public override string NodeName => nameof(SimpleCaseStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);

        if (Selector != null)
            visitor.Visit(Selector);

        if (WhenThens != null)
            foreach (var child in WhenThens)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
