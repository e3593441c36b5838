/*
 * One branch of a simple CASE statement, holding an array of selector values or dangling
 * predicates and an array of statements.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SimpleCaseWhenThen(TextRange textRange) : AstNode(textRange)
{
    [Child] public Statement[] Statements { get; init { field = value; SetParents(value); } }

    [Child] public SelectorValueOrDanglingPredicate[] Selectors { get; init { field = value; SetParents(value); } }

    public override string NodeName => nameof(SimpleCaseWhenThen);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statements != null)
            foreach (var child in Statements)
                if (child != null)
                    visitor.Visit(child);

        if (Selectors != null)
            foreach (var child in Selectors)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
