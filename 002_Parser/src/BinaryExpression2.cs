/*
 * Represents an operator applied to a left and a right SqlExpression, and can compute its value.
 * Evaluate evaluates both sides, then picks an arithmetic, comparison, logical or bitwise helper
 * by the stored operator. Arithmetic and ordering use double when either side is a double, float
 * or decimal, and int otherwise. Addition with a string on either side concatenates instead.
 * Create and CreateAnd build new nodes with an empty text range.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal class BinaryExpression2 : SqlExpression
{
	private OperatorType _operator;
	private SqlExpression? _left;
	private SqlExpression? _right;

	internal BinaryExpression2(TextRange range) : base(range)
	{
	}

	[Child]
	internal SqlExpression? Left
	{
		get => _left;
		set
		{
			_left = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression? Right
	{
		get => _right;
		set
		{
			_right = value;
			value?.SetParentNode(this);
		}
	}

	internal OperatorType GetOperatorType() => _operator;

	internal void SetOperatorType(OperatorType value) => _operator = value;

	public override object Evaluate()
	{
		// Both sides must be set. Both are evaluated before the operator is looked at, so And and
		// Or always evaluate the right side too.
		var left = _left!.Evaluate();
		var right = _right!.Evaluate();

		// Equality uses object.Equals without any conversion, so a boxed int 1 and a double 1.0
		// are unequal, while the ordering cases convert both sides first. An operator not listed
		// here throws ArgumentOutOfRangeException carrying the operator's value.
		return GetOperatorType() switch
		{
			OperatorType.Addition => Add(left, right),
			OperatorType.Subtraction => Subtract(left, right),
			OperatorType.Multiplication => Multiply(left, right),
			OperatorType.Division => Divide(left, right),
			OperatorType.Modulo => Modulo(left, right),
			OperatorType.Equality => Equals(left, right),
			OperatorType.Inequality => !Equals(left, right),
			OperatorType.GreaterThan => CompareValues(left, right) > 0,
			OperatorType.LessThan => CompareValues(left, right) < 0,
			OperatorType.GreaterThanOrEqual => CompareValues(left, right) >= 0,
			OperatorType.LessThanOrEqual => CompareValues(left, right) <= 0,
			OperatorType.And => Convert.ToBoolean(left) && Convert.ToBoolean(right),
			OperatorType.Or => Convert.ToBoolean(left) || Convert.ToBoolean(right),
			OperatorType.BitwiseAnd => Convert.ToInt32(left) & Convert.ToInt32(right),
			OperatorType.BitwiseOr => Convert.ToInt32(left) | Convert.ToInt32(right),
			OperatorType.BitwiseXor => Convert.ToInt32(left) ^ Convert.ToInt32(right),
			_ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322518241), GetOperatorType(), null)
		};
	}

	private static object Add(object left, object right)
	{
		if (left is string || right is string)
		{
			// A string on either side takes precedence over numbers: 1 + "2" gives "12", not 3.
			return $"{left}{right}";
		}

		return HasFloatingPoint(left, right)
			? ToDouble(left) + ToDouble(right)
			: ToInt32(left) + ToInt32(right);
	}

	private static object Subtract(object left, object right)
	{
		return HasFloatingPoint(left, right)
			? ToDouble(left) - ToDouble(right)
			: ToInt32(left) - ToInt32(right);
	}

	private static object Multiply(object left, object right)
	{
		return HasFloatingPoint(left, right)
			? ToDouble(left) * ToDouble(right)
			: ToInt32(left) * ToInt32(right);
	}

	private static object Divide(object left, object right)
	{
		// Integer division truncates, so 7 / 2 gives 3 while 7 / 2.0 gives 3.5. An int zero
		// divisor throws DivideByZeroException; a double zero divisor yields infinity or NaN.
		return HasFloatingPoint(left, right)
			? ToDouble(left) / ToDouble(right)
			: ToInt32(left) / ToInt32(right);
	}

	private static object Modulo(object left, object right)
	{
		// This is always integer arithmetic: 7.4 % 2 converts 7.4 to 7 and returns 1.
		return ToInt32(left) % ToInt32(right);
	}

	private static int CompareValues(object left, object right)
	{
		if (left is string leftStr && right is string rightStr)
		{
			// Ordinal comparison orders by character code, so "B" sorts before "a". A string
			// paired with a number takes the numeric path and must parse as a number.
			return string.Compare(leftStr, rightStr, StringComparison.Ordinal);
		}

		return HasFloatingPoint(left, right)
			? ToDouble(left).CompareTo(ToDouble(right))
			: ToInt32(left).CompareTo(ToInt32(right));
	}

	private static bool HasFloatingPoint(object left, object right)
	{
		return left is double || right is double || left is float || right is float || left is decimal || right is decimal;
	}

	private static int ToInt32(object value)
	{
		return Convert.ToInt32(value);
	}

	private static double ToDouble(object value)
	{
		return Convert.ToDouble(value);
	}

	internal static BinaryExpression2 Create(SqlExpression left, OperatorType op, SqlExpression right)
	{
		// Going through the property setters makes both operands take the new node as their
		// parent.
		var expression = new BinaryExpression2(TextRange.Empty) { Left = left, Right = right };
		expression.SetOperatorType(op);
		return expression;
	}

	internal static SqlExpression CreateAnd(SqlExpression left, SqlExpression right)
	{
		// Each operand passes through DelegatingExpression.Wrap before Create adopts it.
		return Create(DelegatingExpression.Wrap(left), OperatorType.And, DelegatingExpression.Wrap(right));
	}

	public override string NodeName => StringResolver.GetString(-322511637);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Left is not null) visitor.Visit(Left);
		if (Right is not null) visitor.Visit(Right);
		base.AcceptChildren(ref visitor);
	}
}
