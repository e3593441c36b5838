/*
 * A pseudo-type in a type position (a type that is not a data type).
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PseudoType(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(PseudoType);
}
