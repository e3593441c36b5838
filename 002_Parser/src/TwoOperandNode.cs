/*
 * The end bound of a window frame extent (the End child of the extent node in ast.cs).
 */
using Parser.Base;

internal sealed class TwoOperandNode : AstNode
{
    public TwoOperandNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(TwoOperandNode);
}
