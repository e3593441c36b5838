/*
 * Represents a Teradata unary plus or minus over one operand and can compute its value. Plus
 * returns the operand's value unchanged, while minus negates it and always yields a boxed double.
 */
using System;
using Expression = Parser.Teradata.Ast.Expression;
using IEvaluatable = Parser.Base.Interfaces.IEvaluatable;
using TextRange = Parser.Base.TextRange;
using UnaryOperatorType = Parser.Teradata.UnaryOperatorType;
internal sealed class UnaryExpression2 : Expression, IEvaluatable
{
  private UnaryOperatorType _operatorType;
  
  private Expression _operand;
  
  public UnaryExpression2(TextRange a)
      : base(a)
  {
  }
  
  internal UnaryOperatorType GetOperatorType()
  {
    return _operatorType;
  }
  
  internal void SetOperatorType(UnaryOperatorType a)
  {
    _operatorType = a;
  }
  
  [Parser.Base.Child]
  internal Expression Operand
  {
    get
    {
      return _operand;
    }
    set
    {
      _operand = value;
      value?.SetParentNode(this);
    }
  }
  
  public override object Evaluate()
  {
    object result;
    // Any operator other than Positive or Negative falls to the default case, which throws with
    // the operator as the actual value.
    UnaryOperatorType kind = GetOperatorType();
    switch (kind)
    {
      case UnaryOperatorType.Positive:
        result = Operand.Evaluate();
        break;
      case UnaryOperatorType.Negative:
      {
        Expression expr = Operand;
        double value;
        // An integer literal is unboxed as int before negation, so 5 becomes -5 and is then
        // widened to -5.0; the cast throws if the literal's value is not a boxed int.
        if (expr is IntegerLiteralNode intLiteral)
        {
          value = -(int)intLiteral.Evaluate();
        }
        else if (expr != null)
        {
          value = -Convert.ToDouble(expr.Evaluate());
        }
        else
        {
          // A missing operand is reported as an out-of-range argument rather than a null
          // reference.
          throw new ArgumentOutOfRangeException(StringResolver.GetString(-322518262));
        }
        result = value;
        break;
      }
      default:
        throw new ArgumentOutOfRangeException(StringResolver.GetString(-322518241), GetOperatorType(), null);
    }
    return result;
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322518213);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Operand != null)
    {
      visitor.Visit(Operand);
    }
    base.AcceptChildren(ref visitor);
  }
}
