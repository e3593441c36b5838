/*
 * A childless node whose only behaviour is its NodeName lookup through StringResolver.
 */
using Parser.Base;

internal sealed class PlaceholderNode9 : AstNode
{
    public PlaceholderNode9(TextRange range) : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322518402);
}
