/*
 * Represents a leaf node with no fields or children of its own; only its display name
 * distinguishes it.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class PlaceholderNode4 : AstNode
{
  public PlaceholderNode4(TextRange a)
      : base(a)
  {
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322557889);
}
