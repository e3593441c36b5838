/*
 * A leaf node with a fixed name and no children of its own.
 */
using Parser.Base;

internal sealed class PlaceholderNode8 : AstNode
{
  public PlaceholderNode8(TextRange range) : base(range) { }

  public override string NodeName => StringResolver.GetString(-322557833);
}
