/*
 * Keeps an integer literal's source text. It converts to the neutral integer literal with the same
 * text and range, and evaluates to a decimal.
 */
using System.Globalization;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal sealed class IntegerLiteralNode : NamedNodeBase, IIntegerLiteral, ILiteral, IEvaluatable
{
    internal IntegerLiteralNode(string text, TextRange location) : base(text, location) {}

    internal Parser.Omni.Ast.IntegerLiteral ToOmniIntegerLiteral() => new(GetText(), TextRange);

    public override Parser.Omni.Ast.Expression AsOmniExpression() => ToOmniIntegerLiteral();

    public override object Evaluate() => AsDecimal();

    /// <summary>
    /// For example, "42" gives 42 and "1E3" gives 1000. A leading sign or whitespace is not allowed
    /// by these styles, so decimal.Parse throws FormatException on such text.
    /// </summary>
    public decimal AsDecimal() => decimal.Parse(GetText(), NumberStyles.AllowDecimalPoint | NumberStyles.AllowExponent, CultureInfo.InvariantCulture);

    public override string NodeName => StringResolver.GetString(-322513298);
}
