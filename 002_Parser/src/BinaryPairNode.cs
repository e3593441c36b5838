/*
 * Node pairing two qualified names as Left and Right. Setters attach non-null values to this node,
 * and visitors see Left before Right, then the base children.
 */
using Parser.Base;

internal sealed class BinaryPairNode : AstNode
{
  private QualifiedName2 _left;
  private QualifiedName2 _right;

  public BinaryPairNode(TextRange range) : base(range)
  {
  }

  [Child]
  internal QualifiedName2 Left
  {
    get => _left;
    set
    {
      _left = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QualifiedName2 Right
  {
    get => _right;
    set
    {
      _right = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(BinaryPairNode);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Left != null)
    {
      visitor.Visit(Left);
    }

    if (Right != null)
    {
      visitor.Visit(Right);
    }

    base.AcceptChildren(ref visitor);
  }
}
