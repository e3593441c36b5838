/*
 * A statement made of one name-typed expression child. Visiting yields that child, when set, and
 * then the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ExpressionStatementNode(TextRange range) : Statement(range)
{
  private SimpleName expression;

  [Child]
  internal SimpleName Expression
  {
    get => expression;
    set
    {
      expression = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322559858);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Expression != null)
      visitor.Visit(Expression);
    base.AcceptChildren(ref visitor);
  }
}
