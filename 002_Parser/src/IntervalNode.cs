/*
 * An interval expression made of an amount expression and a data-type node as its unit. Both are
 * optional children, visited amount first, then unit, then whatever the ExpressionBase2 base
 * visits.
 */
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class IntervalNode(TextRange range) : ExpressionBase2(range)
{
  private Expression amount;

  private DataTypeNode unit;

  [Child]
  internal Expression Amount
  {
    get => amount;
    set
    {
      amount = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal DataTypeNode Unit
  {
    get => unit;
    set
    {
      unit = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322510933);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Amount != null)
      visitor.Visit(Amount);
    if (Unit != null)
      visitor.Visit(Unit);
    base.AcceptChildren(ref visitor);
  }
}
