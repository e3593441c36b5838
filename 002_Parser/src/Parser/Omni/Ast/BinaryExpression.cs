/*
 * Represents a two-operand operator node and offers three operations on it: Evaluate folds
 * constant operands into a double, bool, long or string result; AndCollect joins a list of
 * conditions into a left-leaning AND chain; and CollapseExpression rebuilds a tree without chosen
 * sub-conditions, reusing unchanged nodes. The child setters link each new child to this node, so
 * trees built by Build, AndCollect or CollapseExpression get correct parent links. AcceptChildren
 * hands a visitor the left side, then the right, then defers to the base class.
 */
using System.Linq;
using Parser.Base;

namespace Parser.Omni.Ast;

public class BinaryExpression : Expression
{
    private OperatorType _type;
    private Expression _leftExpression;
    private Expression _rightExpression;

    public BinaryExpression(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Левая сторона выражения.
    /// </summary>
    [Child]
    public Expression LeftExpression
    {
        get => _leftExpression;
        // Unlike the init-only children of most nodes, both sides can be replaced after
        // construction; the setter links the new child but does not touch the replaced one.
        set
        {
            _leftExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Правая сторона выражения.
    /// </summary>
    [Child]
    public Expression RightExpression
    {
        get => _rightExpression;
        set
        {
            _rightExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Тип бинарного выражения.
    /// </summary>
    public OperatorType OperatorType
    {
        get => _type;
        set => _type = value;
    }

    /// <summary>
    /// Both children must be non-null and are evaluated before the operator is checked, so And and
    /// Or still evaluate the right side. Arithmetic and comparisons convert to double, so 7 / 2
    /// gives 3.5 and dividing by zero yields infinity or NaN without throwing; bitwise operators
    /// and Modulo convert to long, where Convert rounds 2.5 to 2 and a zero divisor throws. C#
    /// masks shift counts to six bits, so 1 &lt;&lt; 65 gives 2.
    /// </summary>
    public override object Evaluate()
    {
        var leftValue = LeftExpression.Evaluate();
        var rightValue = RightExpression.Evaluate();
        object result;
        result = OperatorType switch
        {
            OperatorType.Addition => Convert.ToDouble(leftValue) + Convert.ToDouble(rightValue),
            OperatorType.Subtraction => Convert.ToDouble(leftValue) - Convert.ToDouble(rightValue),
            OperatorType.Multiplication => Convert.ToDouble(leftValue) * Convert.ToDouble(rightValue),
            OperatorType.Division => Convert.ToDouble(leftValue) / Convert.ToDouble(rightValue),
            OperatorType.Equality => Convert.ToDouble(leftValue) == Convert.ToDouble(rightValue),
            OperatorType.Inequality => Convert.ToDouble(leftValue) != Convert.ToDouble(rightValue),
            OperatorType.GreaterThan => Convert.ToDouble(leftValue) > Convert.ToDouble(rightValue),
            OperatorType.LessThan => Convert.ToDouble(leftValue) < Convert.ToDouble(rightValue),
            OperatorType.GreaterThanOrEqual => Convert.ToDouble(leftValue) >= Convert.ToDouble(rightValue),
            OperatorType.LessThanOrEqual => Convert.ToDouble(leftValue) <= Convert.ToDouble(rightValue),
            OperatorType.And => Convert.ToBoolean(leftValue) && Convert.ToBoolean(rightValue),
            OperatorType.Or => Convert.ToBoolean(leftValue) || Convert.ToBoolean(rightValue),
            OperatorType.BitwiseAnd => Convert.ToInt64(leftValue) & Convert.ToInt64(rightValue),
            OperatorType.Modulo => Convert.ToInt64(leftValue) % Convert.ToInt64(rightValue),
            OperatorType.BitwiseOr => Convert.ToInt64(leftValue) | Convert.ToInt64(rightValue),
            OperatorType.BitwiseXor => Convert.ToInt64(leftValue) ^ Convert.ToInt64(rightValue),
            OperatorType.BitwiseShiftLeft => Convert.ToInt64(leftValue) << Convert.ToInt32(rightValue),
            OperatorType.BitwiseShiftRight => Convert.ToInt64(leftValue) >> Convert.ToInt32(rightValue),
            OperatorType.Concatenation => Convert.ToString(leftValue) + Convert.ToString(rightValue),
            _ => throw new ArgumentOutOfRangeException(nameof(OperatorType), OperatorType, null)
        };
        return result;
    }

    /// <summary>
    /// Creates a node with no source text range, for trees built in code rather than parsed; the
    /// setters parent both operands to it.
    /// </summary>
    public static BinaryExpression Build(Expression left, OperatorType op, Expression right) =>
        new BinaryExpression(TextRange.Empty)
        {
            LeftExpression = left,
            RightExpression = right,
            OperatorType = op
        };

    /// <summary>
    /// Связыват элементы конструкций условия by AND.
    /// </summary>
    /// <param name="conditions">Список логических выражений - частей условия.</param>
    /// <returns>Результирующее выражение.</returns>
    public static BinaryExpression AndCollect(List<BinaryExpression> conditions)
    {
        if (conditions.Any(a => a.OperatorType is not (OperatorType.Equality or OperatorType.Inequality)
            && a.LeftExpression is not BinaryExpression
            && a.RightExpression is not BinaryExpression))
        {
            throw new ArgumentException("Cannot collect multi-part binary expressions.");
        }

        // An empty list passes the check above, since Any over nothing is false, and is rejected
        // here; a single condition is returned as is, without an And wrapper.
        if (conditions.Count == 0)
        {
            throw new ArgumentException("Conditions cannot be empty.", nameof(conditions));
        }
        else if (conditions.Count == 1)
        {
            return conditions[0];
        }

        var result = new BinaryExpression(TextRange.Empty)
        {
            LeftExpression = conditions[0],
            OperatorType = OperatorType.And,
            RightExpression = conditions[1]
        };
        // Each further condition wraps the chain built so far as the left side, so [a, b, c, d]
        // becomes ((a AND b) AND c) AND d, and every input is re-parented to its And node.
        for (var i = 2; i < conditions.Count; i++)
        {
            result = new BinaryExpression(TextRange.Empty)
            {
                LeftExpression = result,
                OperatorType = OperatorType.And,
                RightExpression = conditions[i]
            };
        }
        return result;
    }

    /// <summary>
    /// Returns null when node itself is in binsToRemove or nothing of it remains; an unlisted
    /// non-binary node comes back unchanged. Matching goes through the default equality of
    /// Expression, so any node type can be looked up.
    /// </summary>
    public static Expression? CollapseExpression(Expression node, HashSet<BinaryExpression> binsToRemove)
    {
        if (binsToRemove.Contains<Expression>(node))
        {
            return null;
        }
        if (node is not BinaryExpression binary)
        {
            return node;
        }

        var left = CollapseExpression(binary.LeftExpression, binsToRemove);
        var right = CollapseExpression(binary.RightExpression, binsToRemove);

        // When neither side changed, the original node is returned, so untouched subtrees are
        // shared instead of copied.
        if (left == binary.LeftExpression && right == binary.RightExpression)
        {
            return node;
        }
        // If one side vanished, the other takes the place of the whole node: removing b from (a
        // AND b) AND c gives a AND c, built as a new node with the same operator, and the kept
        // children are re-parented to it.
        return (left, right) switch
        {
            (null, null) => null,
            (null, _) => right,
            (_, null) => left,
            _ => new BinaryExpression(TextRange.Empty)
            {
                LeftExpression = left,
                OperatorType = binary.OperatorType,
                RightExpression = right
            }
        };
    }

    public override string NodeName => "бинарное_выражение";

    /// <summary>
    /// Null sides are skipped; the left side is always visited before the right.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftExpression != null)
        {
            visitor.Visit(LeftExpression);
        }
        if (RightExpression != null)
        {
            visitor.Visit(RightExpression);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
