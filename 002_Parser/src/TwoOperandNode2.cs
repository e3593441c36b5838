/*
 * One partition entry of a DATA_COMPRESSION option (DataCompressionNode.Partitions).
 */
using Parser.Base;

internal sealed class TwoOperandNode2 : AstNode
{
    public TwoOperandNode2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(TwoOperandNode2);
}
