/*
 * An operator named in an exclusion item.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Operator(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(Operator);
}
