/*
 * Named node for a literal, keeping its text in the base class.
 */
using Parser.Base;

internal sealed class NamedLiteral : NamedNode
{
  internal NamedLiteral(string value, TextRange textRange) : base(value, textRange)
  {
  }

  public override string NodeName => nameof(NamedLiteral);
}
