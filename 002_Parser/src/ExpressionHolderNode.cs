/*
 * Represents a node holding one quoted string literal. Assigning InnerNode reparents the literal
 * to this holder, and visitors reach it, if present, before the base children.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class ExpressionHolderNode : AstNode
{
  private QuotedStringLiteral _innerNode;
  
  public ExpressionHolderNode(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral InnerNode
  {
    get
    {
      return _innerNode;
    }
    set
    {
      _innerNode = value;
      // Null clears the slot.
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322557979);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (InnerNode != null)
    {
      visitor.Visit(InnerNode);
    }
    base.AcceptChildren(ref visitor);
  }
}
