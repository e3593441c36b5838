/*
 * Db2 node wrapping one simple name as Inner. The setter attaches it to this node, and traversal
 * visits it before the base children.
 */
using Parser.Base;

internal sealed class WrappedNode4 : AstNode
{
  private SimpleName _inner;

  public WrappedNode4(TextRange range) : base(range)
  {
  }

  [Child]
  internal SimpleName Inner
  {
    get => _inner;
    set
    {
      _inner = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(WrappedNode4);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Inner != null)
    {
      visitor.Visit(Inner);
    }

    base.AcceptChildren(ref visitor);
  }
}
