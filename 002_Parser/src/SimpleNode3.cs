/*
 * An identifier node variant whose only addition is its own node name.
 */
using Parser.Base;

internal sealed class SimpleNode3(TextRange range) : IdentifierNode(range)
{
    public override string NodeName => StringResolver.GetString(-322507309);
}
