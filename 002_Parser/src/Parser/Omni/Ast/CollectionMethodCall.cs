/*
 * Represents a statement that calls a collection method through a dot-chained expression with a
 * parameter list.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CollectionMethodCall(TextRange textRange) : Statement(textRange)
{
    [Child]
    public DotChainedExpression ChainedExpression { get; init; }

    [Child]
    public Expression[] Parameters { get; init; }

    public override string NodeName => "CollectionMethodCall";
}
