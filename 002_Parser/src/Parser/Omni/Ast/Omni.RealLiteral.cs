/*
 * Parses the literal's text into a double on demand. AsDouble and Evaluate both call the same
 * helper each time, and no parsed value is stored.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public class RealLiteral(string valueText, TextRange textRange) : ConstantExpression(valueText, textRange)
{
    public double AsDouble() => global::Util.Helper.AsDoubleSafe(this.ValueText);
    public override object? Evaluate()
    {
        return global::Util.Helper.AsDoubleSafe(this.ValueText);
    }
    public override string NodeName => nameof(RealLiteral);
}
