/*
 * Converts real-number literals both ways by passing the literal's text, from GetName or
 * ValueText, together with its text range.
 */
using Parser.Omni;

internal partial class AstConverter
{
    internal Parser.Omni.Ast.RealLiteral ConvertRealLiteralFromBase(RealLiteral2 a) =>
        new(a.GetName(), a.TextRange);

    internal RealLiteral2 ConvertRealLiteralToBase(Parser.Omni.Ast.RealLiteral a) =>
        new(a.ValueText, a.TextRange);
}
