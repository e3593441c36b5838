/*
 * One availability group entry (the Groups list of the node in Ast_g.cs).
 */
using Parser.Base;

internal sealed class AlwaysOnOption : AstNode
{
    public AlwaysOnOption(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlwaysOnOption);
}
