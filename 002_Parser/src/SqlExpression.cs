/*
 * Base class for T-SQL expression nodes, with an optional inner name, an owned list of child
 * expressions, and helpers that read a literal's value by testing its concrete node type and
 * throwing otherwise. WrapJoinOperands copies binary and unary nodes and wraps each copy in a
 * DelegatingExpression. UnwrapJoinOperands strips those wrappers bottom-up and consults the
 * precedence table through RequireAssociation.
 */
using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;

internal abstract class SqlExpression : AstNode, IExpression
{
  private OwnedList<SqlExpression> _children;
  private SimpleName _inner;

  protected SqlExpression(TextRange range) : base(range)
  {
  }

  [Child]
  internal SimpleName Inner
  {
    get => _inner;
    set
    {
      _inner = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<SqlExpression> Children
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _children ??= new OwnedList<SqlExpression>(this);
  }

  public virtual object Evaluate()
  {
    throw new Exception("Expression cannot be evaluated.");
  }

  /// <summary>
  /// Only a NumericLiteral can answer; any other node throws.
  /// </summary>
  public decimal AsDecimalValue()
  {
    if (this is not NumericLiteral i)
    {
      throw new Exception("NO.");
    }

    return i.AsDecimal();
  }

  public string AsStringValue()
  {
    if (this is FullyQualifiedNameNode i)
      return i.AsString;

    if (this is SimpleName j)
      return j.AsString;

    throw new Exception("NO.");
  }

  /// <summary>
  /// For a qualified name, returns its object identifier rather than the full name.
  /// </summary>
  internal SimpleName GetLiteralOperand()
  {
    if (this is FullyQualifiedNameNode i)
      return i.ObjectIdentifier;

    if (this is SimpleName j)
      return j;

    throw new Exception("FAIL!");
  }

  /// <summary>
  /// The explicit double-to-decimal cast throws OverflowException for NaN, infinity or magnitudes
  /// beyond decimal's range.
  /// </summary>
  public decimal AsDecimalFromDouble()
  {
    if (this is not RealLiteral2 i)
    {
      throw new Exception("NO.");
    }

    return (decimal)i.AsDouble();
  }

  public string GetLiteralText()
  {
    if (this is not QuotedStringLiteral i)
    {
      throw new Exception("NO.");
    }

    return i.LiteralValue();
  }

  /// <summary>
  /// Copies each binary and unary node with its operator type and wraps the copy, while literals
  /// are reused bare. For a = 1, with a a column name, the result is Delegating(Binary(=,
  /// Delegating(a), 1)).
  /// </summary>
  public static SqlExpression WrapJoinOperands(SqlExpression expression)
  {
    switch (expression)
    {
      case BinaryExpression2 binary:
      {
        BinaryExpression2 result = new(expression.TextRange)
        {
          Left = WrapJoinOperands(binary.Left),
          Right = WrapJoinOperands(binary.Right)
        };

        result.SetOperatorType(binary.GetOperatorType());

        return new DelegatingExpression(expression.TextRange)
        {
          Inner6 = result
        };
      }

      case UnaryExpression3 unary:
      {
        UnaryExpression3 result = new(unary.TextRange)
        {
          Operand = WrapJoinOperands(unary.Operand)
        };

        result.SetOperatorType(unary.GetOperatorType());

        return new DelegatingExpression(expression.TextRange)
        {
          Inner6 = result
        };
      }

      // An existing wrapper is returned as it is, without descending into it.
      case DelegatingExpression delegating:
        return delegating;

      case ILiteral:
        return expression;

      // A missing operand throws rather than yielding a wrapper around null.
      case null:
        throw new Exception("Unexpected!");

      default:
        return new DelegatingExpression(expression.TextRange)
        {
          Inner6 = expression
        };
    }
  }

  /// <summary>
  /// Rewrites binary nodes in place, unwrapping both operands before the node itself. A wrapper is
  /// replaced by the unwrapped result of its inner node, so nested wrapper layers all disappear.
  /// </summary>
  public static SqlExpression UnwrapJoinOperands(SqlExpression expression)
  {
    switch (expression)
    {
      case BinaryExpression2 binary:
      {
        binary.Left = UnwrapJoinOperands(binary.Left);
        binary.Right = UnwrapJoinOperands(binary.Right);

        if (binary is { Left: DelegatingExpression left } && RequireAssociation(binary.GetOperatorType(), left.Inner6))
        {
          binary.Left = left.Inner6;
        }

        if (binary is { Right: DelegatingExpression right } && RequireAssociation(binary.GetOperatorType(), right.Inner6))
        {
          binary.Right = right.Inner6;
        }

        return binary;
      }

      case DelegatingExpression delegating:
        return UnwrapJoinOperands(delegating.Inner6);

      default:
        return expression;
    }
  }

  /// <summary>
  /// True only when inner is binary and its operator ranks higher in the table than outer. For
  /// example, outer Multiplication (2) with inner Addition (3) gives 2 &lt; 3, which is true.
  /// </summary>
  private static bool RequireAssociation(OperatorType outer, SqlExpression inner)
  {
    return inner is BinaryExpression2 binary && GetPrecedence(outer) < GetPrecedence(binary.GetOperatorType());
  }

  /// <summary>
  /// Lower numbers bind tighter: old-style outer-join operators rank 0, above arithmetic,
  /// comparison, And (6) and Or (7). Any operator not listed throws ArgumentOutOfRangeException.
  /// </summary>
  private static int GetPrecedence(OperatorType outer)
  {
    return outer switch
    {
      OperatorType.OldStyleLeftJoin => 0,
      OperatorType.OldStyleRightJoin => 0,

      OperatorType.Multiplication => 2,
      OperatorType.Division => 2,
      OperatorType.Modulo => 2,

      OperatorType.Addition => 3,
      OperatorType.Subtraction => 3,
      OperatorType.BitwiseAnd => 3,
      OperatorType.BitwiseOr => 3,
      OperatorType.BitwiseXor => 3,

      OperatorType.Equality => 4,
      OperatorType.Inequality => 4,
      OperatorType.GreaterThan => 4,
      OperatorType.LessThan => 4,
      OperatorType.GreaterThanOrEqual => 4,
      OperatorType.LessThanOrEqual => 4,
      OperatorType.NotGreaterThan => 4,
      OperatorType.NotLessThan => 4,

      OperatorType.And => 6,

      OperatorType.Or => 7,

      _ => throw new ArgumentOutOfRangeException(nameof(outer), outer, null)
    };
  }

  /// <summary>
  /// Visits Inner, then each non-null child, then the base children.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Inner != null)
    {
      visitor.Visit(Inner);
    }

    if (Children != null)
    {
      foreach (SqlExpression child in Children)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    base.AcceptChildren(ref visitor);
  }
}
