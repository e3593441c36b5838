/*
 * This node's only content is an ordered list of expressions, created in the constructor so
 * GetChildren never returns null. Visiting walks the list in order, skips null entries, then calls
 * the base.
 */
using Parser.Base;

internal sealed class ItemListNode3 : AstNode
{
  private readonly OwnedList<SqlExpression> children;

  internal ItemListNode3(TextRange range) : base(range)
  {
    children = new OwnedList<SqlExpression>(this);
  }

  internal OwnedList<SqlExpression> GetChildren() => children;

  public override string NodeName => StringResolver.GetString(-322488084);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (GetChildren() != null)
    {
      foreach (SqlExpression node in GetChildren())
      {
        if (node != null)
          visitor.Visit(node);
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
