/*
 * Wraps the HAVING condition as an Expression node. The condition is linked back to this node on
 * init and is the only child visited before the base children; a missing condition adds nothing.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// HAVING clause of GROUP BY.
/// </summary>
public sealed class HavingClause : Expression
{
    public HavingClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(HavingClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null) visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
