/*
 * Expression node for a simple CASE, holding a selector, an else result and two separate arrays of
 * conditions and results.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SimpleCaseExpression(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression Selector { get; init { field = value; SetParent(value); } }

    [Child] public Expression ElseResult { get; init { field = value; SetParent(value); } }

    [Child] public Expression[] Conditions { get; init { field = value; SetParents(value); } }

    [Child] public Expression[] Results { get; init { field = value; SetParents(value); } }

    public override string NodeName => nameof(SimpleCaseExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Selector != null)
            visitor.Visit(Selector);

        if (ElseResult != null)
            visitor.Visit(ElseResult);

        if (Conditions != null)
            foreach (var child in Conditions)
                if (child != null)
                    visitor.Visit(child);

        if (Results != null)
            foreach (var child in Results)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
