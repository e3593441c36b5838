/*
 * A platform or handler name given to a routine or a Db2 node (Handler, Value).
 */
using Parser.Base;

internal sealed class PlatformTypeNode : AstNode
{
    public PlatformTypeNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(PlatformTypeNode);
}
