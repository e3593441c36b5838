/*
 * Leaf SQL expression node with no children beyond its text range.
 */
using Parser.Base;
internal sealed class SimpleNode : SqlExpression
{
    public SimpleNode(TextRange range) : base(range)
    {
    }
    public override string NodeName => StringResolver.GetString(-322513948);
}
