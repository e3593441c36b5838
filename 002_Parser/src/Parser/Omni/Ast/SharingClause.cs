/*
 * Marker node with no properties, so only its type and text range carry information.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class SharingClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(SharingClause);
}
