/*
 * One file spec of a RESTORE statement (WhileStatement.cs FileSpecs list).
 */
using Parser.Base;

internal sealed class RestoreOptionsNode : AstNode
{
    public RestoreOptionsNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(RestoreOptionsNode);
}
