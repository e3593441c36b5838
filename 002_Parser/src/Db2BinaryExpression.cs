/*
 * Wraps a DB2 binary operation (an operator plus a left and a right operand) as a tree node and
 * converts it to and from the dialect-neutral Omni form. The Omni constructor maps the operator
 * through a switch. It then converts each operand with FromOmniExpression and assigns it through
 * the properties, so each operand is parented to this node. AsOmniBinaryExpression reverses this,
 * using AsOmniOperatorType for the operator and each operand's own AsOmniExpression. Visitors
 * reach the operands through AcceptChildren, left first.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
internal class Db2BinaryExpression : Expression
{
    private OperatorType _operator;
    private Expression _leftExpression;
    private Expression _rightExpression;
    internal Db2BinaryExpression(Parser.Omni.Ast.BinaryExpression binaryExpression) : this(binaryExpression.TextRange)
    {
        var db2OperatorType = binaryExpression.OperatorType switch
        {
            Parser.Omni.OperatorType.Addition => OperatorType.Addition,
            Parser.Omni.OperatorType.Subtraction => OperatorType.Subtraction,
            Parser.Omni.OperatorType.Multiplication => OperatorType.Multiplication,
            Parser.Omni.OperatorType.Division => OperatorType.Division,
            Parser.Omni.OperatorType.Equality => OperatorType.Equality,
            Parser.Omni.OperatorType.Inequality => OperatorType.Inequality,
            Parser.Omni.OperatorType.GreaterThan => OperatorType.GreaterThan,
            Parser.Omni.OperatorType.LessThan => OperatorType.LessThan,
            Parser.Omni.OperatorType.GreaterThanOrEqual => OperatorType.GreaterThanOrEqual,
            Parser.Omni.OperatorType.LessThanOrEqual => OperatorType.LessThanOrEqual,
            Parser.Omni.OperatorType.And => OperatorType.And,
            Parser.Omni.OperatorType.Or => OperatorType.Or,
            Parser.Omni.OperatorType.Modulo => OperatorType.Modulo,
            Parser.Omni.OperatorType.Concatenation => OperatorType.Concatenation,
            Parser.Omni.OperatorType.Exponentiation => OperatorType.Exponentiation,
            _ => OperatorType.Invalid
        };
        // Operands are assigned through the properties rather than the fields, so each converted
        // operand gets this node as its parent.
        SetOperator(db2OperatorType);
        LeftExpression = FromOmniExpression(binaryExpression.LeftExpression);
        RightExpression = FromOmniExpression(binaryExpression.RightExpression);
    }
    public Db2BinaryExpression(TextRange range) : base(range) { }
    /// <summary>
    /// Builds a new Omni node with the same TextRange. Both operands must be set before this is
    /// called, because each is dereferenced to call AsOmniExpression.
    /// </summary>
    internal Parser.Omni.Ast.BinaryExpression AsOmniBinaryExpression()
    {
        var omniOpType = AsOmniOperatorType(GetOperator());
        return new Parser.Omni.Ast.BinaryExpression(TextRange)
        {
            LeftExpression = LeftExpression.AsOmniExpression(),
            RightExpression = RightExpression.AsOmniExpression(),
            OperatorType = omniOpType
        };
    }
    /// <summary>
    /// Mirrors the constructor's switch: each of the fifteen DB2 operators maps to the Omni member
    /// of the same name, and Invalid or any other value maps to Omni Invalid.
    /// </summary>
    internal static Parser.Omni.OperatorType AsOmniOperatorType(OperatorType op) =>
        op switch
        {
            OperatorType.Addition => Parser.Omni.OperatorType.Addition,
            OperatorType.Subtraction => Parser.Omni.OperatorType.Subtraction,
            OperatorType.Multiplication => Parser.Omni.OperatorType.Multiplication,
            OperatorType.Division => Parser.Omni.OperatorType.Division,
            OperatorType.Equality => Parser.Omni.OperatorType.Equality,
            OperatorType.Inequality => Parser.Omni.OperatorType.Inequality,
            OperatorType.GreaterThan => Parser.Omni.OperatorType.GreaterThan,
            OperatorType.LessThan => Parser.Omni.OperatorType.LessThan,
            OperatorType.GreaterThanOrEqual => Parser.Omni.OperatorType.GreaterThanOrEqual,
            OperatorType.LessThanOrEqual => Parser.Omni.OperatorType.LessThanOrEqual,
            OperatorType.And => Parser.Omni.OperatorType.And,
            OperatorType.Or => Parser.Omni.OperatorType.Or,
            OperatorType.Modulo => Parser.Omni.OperatorType.Modulo,
            OperatorType.Concatenation => Parser.Omni.OperatorType.Concatenation,
            OperatorType.Exponentiation => Parser.Omni.OperatorType.Exponentiation,
            _ => Parser.Omni.OperatorType.Invalid
        };
    /// <summary>
    /// Overrides the base conversion, so a binary node handled as a plain Expression still produces
    /// an Omni BinaryExpression.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return AsOmniBinaryExpression();
    }
    internal OperatorType GetOperator()
    {
        return _operator;
    }
    internal void SetOperator(OperatorType value)
    {
        _operator = value;
    }
    /// <summary>
    /// Storing an operand also sets its parent to this node; a null operand is stored without any
    /// parent call. RightExpression follows the same rule.
    /// </summary>
    [Child]
    internal Expression LeftExpression
    {
        get => _leftExpression;
        set
        {
            _leftExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression RightExpression
    {
        get => _rightExpression;
        set
        {
            _rightExpression = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => "Binary Operator";
    /// <summary>
    /// Visits the left operand, then the right operand, skipping either if it is null. It then lets
    /// the base class visit its own children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftExpression != null)
            visitor.Visit(LeftExpression);
        if (RightExpression != null)
            visitor.Visit(RightExpression);
        base.AcceptChildren(ref visitor);
    }
}
