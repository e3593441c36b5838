/*
 * A Db2 hexadecimal literal (X'...'), kept as its source text like IntegerLiteralNode2. It converts
 * to the neutral hex string literal with the same text and range.
 */
using Parser.Base;

internal sealed class HexStringNode : TextExpression
{
    internal HexStringNode(string value, TextRange textRange) : base(value, textRange) { }

    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.HexStringLiteral(GetName(), TextRange);

    public override string NodeName => nameof(HexStringNode);
}
