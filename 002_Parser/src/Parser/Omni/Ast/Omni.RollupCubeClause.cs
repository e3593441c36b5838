/*
 * Represents a ROLLUP or CUBE grouping clause. The Rollup flag is the only field that tells the
 * two forms apart. The parameter expressions are parented on assignment and visited in array
 * order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>ROLLUP | CUBE ( expression [,...] )</c>
/// </summary>
public sealed class RollupCubeClause(TextRange textRange) : AstNode(textRange)
{
    public bool Rollup { get; init; }

    /// <summary>
    /// The property starts as an empty array, so a clause built without parameters visits nothing.
    /// Assigning null is still handled by the null checks in both accessors.
    /// </summary>
    [Child]
    public Expression[] Parameters
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    } = [];

    public override string NodeName => nameof(RollupCubeClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Parameters is not null)
            foreach (var c in Parameters)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
