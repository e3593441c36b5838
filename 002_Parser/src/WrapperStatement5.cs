/*
 * Represents a node wrapping one SqlExpression child. The setter reparents the child, and
 * traversal visits it, when set, before the base children. Unlike most nodes here, its constructor
 * is internal.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class WrapperStatement5 : AstNode
{
  private SqlExpression _child;
  
  internal WrapperStatement5(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal SqlExpression Child
  {
    get
    {
      return _child;
    }
    set
    {
      _child = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322539125);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Child != null)
    {
      visitor.Visit(Child);
    }
    base.AcceptChildren(ref visitor);
  }
}
