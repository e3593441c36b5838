/*
 * Base for expression nodes, converting between this tree and the shared tree in both directions.
 * FromOmniExpression builds nodes from shared ones, and subclasses override AsOmniExpression to go
 * the other way. The helpers read a literal's integer value or a name's text, and they throw on
 * any other node.
 */
namespace Parser.Db2.Ast;

public abstract class Expression : AstNode, Base.Interfaces.Ast.IExpression
{
    protected Expression
    (
        TextRange textRange
    )
        : base(textRange)
    { }

    /// <summary>
    /// Null maps to null, and a shared type without an arm throws ArgumentOutOfRangeException. The
    /// first matching arm wins, so a derived type listed after its base would never be reached.
    /// </summary>
    internal static Expression? FromOmniExpression
    (
        Omni.Ast.Expression? expr
    ) => expr switch
    {
        null => null,
        Omni.Ast.BetweenExpression o => new BetweenExpression2(o),
        Omni.Ast.BinaryExpression o => new Db2BinaryExpression(o),
        Omni.Ast.DefaultExpression o => new DefaultExpr(o),
        Omni.Ast.FullName o => QualifiedName2.FromOmniFullName(o),
        Omni.Ast.StandardFunctionExpression o => new Db2StandardFunctionExpression(o),
        Omni.Ast.Identifier o =>  IdentifierExpression.FromOmniIdentifier(o),
        Omni.Ast.IntegerLiteral o => IntegerLiteralNode2.FromOmni(o),
        Omni.Ast.IsNullExpression o => new IsNullPredicate(o),
        Omni.Ast.LikeExpression o => new LikeExpression2(o),
        Omni.Ast.NotExpression o => new NotExpression3(o),
        Omni.Ast.NullExpression o => new NullLiteralExpression(o),
        Omni.Ast.RealLiteral o => DoubleLiteral.FromOmni(o),
        Omni.Ast.SearchedCaseExpression o => new SearchedCaseNode(o),
        Omni.Ast.SimpleCaseExpression o => new DbSimpleCaseExpression(o),
        Omni.Ast.StringLiteral o => StringLiteralNode.FromOmniStringLiteral(o),
        Omni.Ast.UnaryExpression o => new DbUnaryExpression(o),
        _ => throw new ArgumentOutOfRangeException(nameof(expr)),
    };

    /// <summary>
    /// Subclasses that can be translated override this; the base version throws ParserException.
    /// </summary>
    public virtual Omni.Ast.Expression AsOmniExpression()
        => throw new Base.ParserException("Not translatable");

    public virtual object? Evaluate()
        => throw new Base.ParserException("Not evaluatable");

    /// <summary>
    /// Only integer literals qualify, so a literal 42 returns 42m. Every other node throws.
    /// </summary>
    public decimal IntegerValue()
    => this switch
    {
        IntegerLiteralNode2 o => o.AsDecimal(),
        _ => throw new Exception("Not a numerical expression"),
    };

    public string NameAsString()
        => this switch
        {
            QualifiedName2 o => o.AsString,
            IdentifierExpression o => o.AsString,
            _ => throw new Exception("Not a numerical expression"),
    };
}
