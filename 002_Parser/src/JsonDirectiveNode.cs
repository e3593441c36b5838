/*
 * One directive of a FOR JSON clause (the Items of the node in Bev.g.cs).
 */
using Parser.Base;

internal sealed class JsonDirectiveNode : AstNode
{
    public JsonDirectiveNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(JsonDirectiveNode);
}
