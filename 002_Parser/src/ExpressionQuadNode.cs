/*
 * Node grouping two simple names with a data-type reference between them and an optional trailing
 * expression. Every setter makes this node the parent of a non-null value, so the four slots can
 * be filled in any order.
 */
using Parser.Base;

internal sealed class ExpressionQuadNode : AstNode
{
  private SimpleName _firstOperand;
  private DataTypeReference _separator;
  private SimpleName _secondOperand;
  private SqlExpression _trailer;

  public ExpressionQuadNode(TextRange range) : base(range)
  {
  }

  [Child]
  internal SimpleName FirstOperand
  {
    get => _firstOperand;
    set
    {
      _firstOperand = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal DataTypeReference Separator
  {
    get => _separator;
    set
    {
      _separator = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName SecondOperand
  {
    get => _secondOperand;
    set
    {
      _secondOperand = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Trailer
  {
    get => _trailer;
    set
    {
      _trailer = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(ExpressionQuadNode);

  /// <summary>
  /// Follows the slots as written: first operand, separator, second operand, trailer, then whatever
  /// the base class walks. Null slots are skipped.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (FirstOperand != null)
    {
      visitor.Visit(FirstOperand);
    }

    if (Separator != null)
    {
      visitor.Visit(Separator);
    }

    if (SecondOperand != null)
    {
      visitor.Visit(SecondOperand);
    }

    if (Trailer != null)
    {
      visitor.Visit(Trailer);
    }

    base.AcceptChildren(ref visitor);
  }
}
