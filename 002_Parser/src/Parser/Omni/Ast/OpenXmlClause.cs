/*
 * An OPENXML row source of a table reference.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenXmlClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(OpenXmlClause);
}
