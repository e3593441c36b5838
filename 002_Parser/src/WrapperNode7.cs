/*
 * Represents a node that wraps a single simple name. The setter makes the name this node's child,
 * and visitors see it, when set, before the base children.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class WrapperNode7 : AstNode
{
  private SimpleName _wrappedNode;
  
  public WrapperNode7(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal SimpleName WrappedNode
  {
    get
    {
      return _wrappedNode;
    }
    set
    {
      _wrappedNode = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322557404);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (WrappedNode != null)
    {
      visitor.Visit(WrappedNode);
    }
    base.AcceptChildren(ref visitor);
  }
}
