/*
 * Dollar-quoted string literal node that passes its text to ConstantExpression and adds only a
 * display name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DollarQuotedStringLiteral : ConstantExpression
{
    public DollarQuotedStringLiteral(string valueText, TextRange textRange) 
        : base(valueText, textRange)
    {
    }

    public override string NodeName => "DOLLAR QUOTED STRING LITERAL";
}
