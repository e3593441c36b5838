/*
 * Adds one parenthesized child to the ConstraintNode2 base. Visiting yields that child first and
 * then whatever the base visits.
 */
using Parser.Base;

internal sealed class WrapperNode3(TextRange range) : ConstraintNode2(range)
{
  private ParenthesizedNode inner;

  [Child]
  internal ParenthesizedNode Inner
  {
    get => inner;
    set
    {
      inner = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322511500);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Inner != null)
      visitor.Visit(Inner);
    base.AcceptChildren(ref visitor);
  }
}
