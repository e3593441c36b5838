/*
 * A procedure declaration inside a type body.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ProcDeclInType(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ProcDeclInType);
}
