/*
 * A procedure specification in a subprogram specification.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ProcedureSpec(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ProcedureSpec);
}
