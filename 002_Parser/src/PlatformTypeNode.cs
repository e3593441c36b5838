/*
 * A platform or handler name given to a routine or a Db2 node (Handler, Value); its platform
 * kind is held as its type.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class PlatformTypeNode : AstNode
{
    private PlatformType _platformType;

    public PlatformTypeNode(TextRange textRange) : base(textRange)
    {
    }

    internal PlatformType GetPlatformType() => _platformType;

    internal void SetPlatformType(PlatformType value) => _platformType = value;

    public override string NodeName => nameof(PlatformTypeNode);
}
