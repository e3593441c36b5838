/*
 * A unary expression over one operand; Evaluate computes its constant value for unary plus, minus
 * and bitwise NOT.
 */
using System;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;

internal sealed class UnaryExpression3 : SqlExpression, IEvaluatable
{
  private UnaryOperatorType _unaryOperatorType;

  internal UnaryExpression3(TextRange range) : base(range) { }

  [Child]
  internal SqlExpression? Operand
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  internal UnaryOperatorType GetOperatorType()
  {
      return _unaryOperatorType;
  }

  internal void SetOperatorType(UnaryOperatorType value)
  {
      _unaryOperatorType = value;
  }

  /// <summary>
  /// Unary plus returns the operand's value. Bitwise NOT applies only to a NumericLiteral read as
  /// Int32, so a literal 5 gives -6. NOT over any other operand falls through to
  /// ArgumentOutOfRangeException.
  /// </summary>
  public override object Evaluate()
  {
      return GetOperatorType() switch
      {
          Parser.TSQL.Base.UnaryOperatorType.Positive => Operand!.Evaluate(),
          Parser.TSQL.Base.UnaryOperatorType.Negative => NegativeValue(),
          Parser.TSQL.Base.UnaryOperatorType.BitwiseNot when Operand is NumericLiteral literal => ~literal.AsInt32(),
          _ => throw new ArgumentOutOfRangeException(nameof(UnaryOperatorType), GetOperatorType(), null)
      };
  }

  public override string NodeName => "UNARY_EXPRESSION";

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Operand is not null)
      {
          visitor.Visit(Operand);
      }

      base.AcceptChildren(ref visitor);
  }

  /// <summary>
  /// A numeric literal is negated as an int, so 5 gives -5. Any other operand is converted to
  /// double first, so a value of 3 becomes -3.0. A null operand throws ArgumentOutOfRangeException.
  /// </summary>
  private object NegativeValue()
  {
      return Operand switch
      {
          NumericLiteral literal => -(int)literal.Evaluate(),
          null => throw new ArgumentOutOfRangeException(nameof(Operand)),
          _ => -Convert.ToDouble(Operand.Evaluate())
      };
  }
}
