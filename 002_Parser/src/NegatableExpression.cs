/*
 * Wraps one identifier expression with a negation flag. The flag is plain state read through
 * GetNegated and is not visited; the only child a visitor reaches is Expression.
 */
using Parser.Base;

internal sealed class NegatableExpression : AstNode
{
  private bool _negated;

  public NegatableExpression(TextRange range) : base(range) { }

  internal bool GetNegated()
  {
      return _negated;
  }

  internal void SetNegated(bool value)
  {
      _negated = value;
  }

  [Child]
  internal IdentifierExpression? Expression
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  public override string NodeName => StringResolver.GetString(-322516055);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Expression is not null)
      {
          visitor.Visit(Expression);
      }

      base.AcceptChildren(ref visitor);
  }
}
