/*
 * Holds a BETWEEN-style test as an identifier subject with a lower and an upper bound. Visiting
 * goes subject, lower bound, upper bound, then the base type, skipping any part left null.
 */
using Parser.Base;
using Expression = Parser.Db2.Ast.Expression;

internal sealed class BetweenExpressionNode(TextRange range) : AstNode(range)
{
  private IdentifierExpression subject;

  /// <summary>
  /// This bound is typed through the Db2 Expression alias at the top of the file, as is upperBound.
  /// </summary>
  private Expression lowerBound;

  private Expression upperBound;

  [Child]
  internal IdentifierExpression Subject
  {
    get => subject;
    set
    {
      subject = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal Expression LowerBound
  {
    get => lowerBound;
    set
    {
      lowerBound = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal Expression UpperBound
  {
    get => upperBound;
    set
    {
      upperBound = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322515078);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Subject != null)
      visitor.Visit(Subject);
    if (LowerBound != null)
      visitor.Visit(LowerBound);
    if (UpperBound != null)
      visitor.Visit(UpperBound);
    base.AcceptChildren(ref visitor);
  }
}
