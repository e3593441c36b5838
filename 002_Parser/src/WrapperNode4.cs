/*
 * A BinaryExpression2 subtype that differs only by its node name.
 */
using Parser.Base;

internal sealed class WrapperNode4 : BinaryExpression2
{
    internal WrapperNode4(TextRange range) : base(range) { }

    public override string NodeName => StringResolver.GetString(-322516808);
}
