/*
 * A constant whose raw source text goes to the ConstantExpression base unchanged. It adds no
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BinStringLiteral : ConstantExpression
{
    public BinStringLiteral(
        string valueText,
        TextRange textRange) : base(valueText, textRange)
    {
    }

    public override string NodeName => nameof(BinStringLiteral);
}
