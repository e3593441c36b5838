/*
 * Real (floating-point) literal of the T-SQL tree that keeps its source text and reads it as a
 * double on demand, as NumericLiteral does for whole numbers. The printers write the text back and
 * the partition analyzers read the value.
 */
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal sealed class RealLiteral2 : NamedNode, IRealLiteral, ILiteral, IEvaluatable
{
    internal RealLiteral2(string value, TextRange textRange) : base(value, textRange)
    {
    }

    public override object Evaluate()
        => AsDouble();

    public double AsDouble()
        => Util.Helper.AsDoubleSafe(GetName().AsSpan());

    public override string NodeName => nameof(RealLiteral2);
}
