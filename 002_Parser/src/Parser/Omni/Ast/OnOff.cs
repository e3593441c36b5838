/*
 * Stores one OnOffType value, fixed at construction; it has no children to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OnOff : AstNode
{
    private readonly OnOffType value;

    public OnOff(TextRange textRange) : base(textRange) { }

    public OnOffType Value
    {
        get => value;
        init => this.value = value;
    }

    public override string NodeName => nameof(OnOff);
}
