/*
 * Constant expression that passes its value text and range straight to ConstantExpression and adds
 * only its own node name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MoneyLiteral(string valueText, TextRange textRange) : ConstantExpression(valueText, textRange)
{
    public override string NodeName => NodeNameProvider.GetString(-322540426);
}
