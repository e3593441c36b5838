/*
 * A node with no children of its own; it adds only its resolved name to the base type.
 */
using Parser.Base;

internal sealed class EmptyNode(TextRange range) : AstNode(range)
{
  public override string NodeName => StringResolver.GetString(-322564009);
}
