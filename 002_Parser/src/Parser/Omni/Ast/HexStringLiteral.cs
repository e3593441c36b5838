/*
 * A constant node holding hex string text; the text and range pass straight to ConstantExpression.
 */
namespace Parser.Omni.Ast;

public sealed class HexStringLiteral : ConstantExpression
{
    public HexStringLiteral(string valueText, TextRange textRange)
        : base(valueText, textRange)
    {
    }

    public override string NodeName => nameof(HexStringLiteral);
}
