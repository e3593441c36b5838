/*
 * Leaf node holding one Db2 compression type. It overrides no child walk and exposes the value
 * only through its get and set methods.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class CompressionNode : AstNode
{
    private CompressType _type;

    public CompressionNode(TextRange range) : base(range)
    {
    }

    internal CompressType GetCompressType()
    {
        return _type;
    }

    internal void SetCompressType(CompressType value)
    {
        _type = value;
    }


    public override string NodeName => "Semantic Table Agg Option Node";
}
