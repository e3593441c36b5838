/*
 * Typed node holding a data-type selector and two expressions named for the when and else
 * branches. Each setter attaches a non-null value to this node as parent.
 */
using Parser.Base;

internal sealed class PredicateExpression : TypedNodeBase
{
  private DataTypeReference _selector;
  private SqlExpression _whenValue;
  private SqlExpression _elseValue;

  public PredicateExpression(TextRange range) : base(range)
  {
  }

  [Child]
  internal DataTypeReference Selector
  {
    get => _selector;
    set
    {
      _selector = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression WhenValue
  {
    get => _whenValue;
    set
    {
      _whenValue = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression ElseValue
  {
    get => _elseValue;
    set
    {
      _elseValue = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(PredicateExpression);

  /// <summary>
  /// Order is Selector, WhenValue, ElseValue, then the base children. Unset slots are skipped.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Selector != null)
    {
      visitor.Visit(Selector);
    }

    if (WhenValue != null)
    {
      visitor.Visit(WhenValue);
    }

    if (ElseValue != null)
    {
      visitor.Visit(ElseValue);
    }

    base.AcceptChildren(ref visitor);
  }
}
