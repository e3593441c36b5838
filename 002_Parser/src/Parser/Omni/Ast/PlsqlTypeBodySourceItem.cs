/*
 * One item of a type body source.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PlsqlTypeBodySourceItem(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(PlsqlTypeBodySourceItem);
}
