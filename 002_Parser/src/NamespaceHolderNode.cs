/*
 * Node wrapping a single ChildListNode2 as Target. The setter attaches it to this node, and
 * traversal visits it before the base children.
 */
using Parser.Base;

internal sealed class NamespaceHolderNode : AstNode
{
  private ChildListNode2 _target;

  public NamespaceHolderNode(TextRange range) : base(range)
  {
  }

  [Child]
  internal ChildListNode2 Target
  {
    get => _target;
    set
    {
      _target = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(NamespaceHolderNode);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Target != null)
    {
      visitor.Visit(Target);
    }

    base.AcceptChildren(ref visitor);
  }
}
