/*
 * Wraps a single optional expression. The visitor sees it first, then whatever the base node
 * visits.
 */
using Parser.Base;

internal sealed class ContentNode(TextRange range) : AstNode(range)
{
  private SqlExpression content;

  [Child]
  internal SqlExpression Content
  {
    get => content;
    set
    {
      content = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322557753);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Content != null)
      visitor.Visit(Content);
    base.AcceptChildren(ref visitor);
  }
}
