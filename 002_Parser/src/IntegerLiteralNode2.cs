/*
 * A Db2 integer literal, kept as its source text like DoubleLiteral. It converts to and from the
 * neutral integer literal with the same text and range, and evaluates to a decimal.
 */
using System.Globalization;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal sealed class IntegerLiteralNode2 : TextExpression, IIntegerLiteral, ILiteral, IEvaluatable
{
    internal IntegerLiteralNode2(string value, TextRange textRange) : base(value, textRange) { }

    /// <summary>
    /// A null input gives a null result; otherwise the text and range are taken from the other
    /// literal.
    /// </summary>
    internal static IntegerLiteralNode2 FromOmni(Parser.Omni.Ast.IntegerLiteral literal)
        => literal == null ? null : new IntegerLiteralNode2(literal.ValueText, literal.TextRange);

    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.IntegerLiteral(GetName(), TextRange);

    public override object Evaluate() => AsDecimal();

    public decimal AsDecimal() => decimal.Parse(GetName(), NumberStyles.AllowDecimalPoint | NumberStyles.AllowExponent, CultureInfo.InvariantCulture);

    public override string NodeName => nameof(IntegerLiteralNode2);
}
