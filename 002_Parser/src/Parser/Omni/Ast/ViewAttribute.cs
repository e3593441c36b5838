/*
 * Leaf node carrying only a ViewAttributeType value. It adds no children to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ViewAttribute(TextRange textRange) : AstNode(textRange)
{
    public ViewAttributeType Type { get; init; }
    public override string NodeName { get; } = nameof(ViewAttribute).ToUpper();
}
