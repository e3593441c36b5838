/*
 * Holds only the kind of an on/off SET option, has no children to visit, and its Type can be
 * reassigned after construction.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SetOnOffItem(TextRange textRange) : AstNode(textRange)
{
    public SetOnOffItemType Type { get; set; }

    public override string NodeName => nameof(SetOnOffItem);
}
