/*
 * Adds nothing to the single-body statement base except its resolved node name.
 */
using Parser.Base;

internal sealed class AliasedNode(TextRange range) : SingleBodyStatement(range)
{
  public override string NodeName => StringResolver.GetString(-322541984);
}
