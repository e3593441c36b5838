/*
 * A procedure declaration in a declaration section.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ProcedureDeclaration(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ProcedureDeclaration);
}
