/*
 * Represents a REPLACE call with three expression children: the source, the search value and the
 * replacement. The children are visited in that order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>REPLACE(expr, search, replace)</c>
/// </summary>
public sealed class ReplaceFunction(TextRange textRange) : BaseFunctionExpression(textRange)
{
    [Child]
    public Expression? Expression
    {
        get;
        // These use set rather than init, so a child can be swapped after construction. Each new
        // value gets this node as its parent at assignment.
        set { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Expression? Search
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Expression? Replace
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReplaceFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        if (Search != null) visitor.Visit(Search);
        if (Replace != null) visitor.Visit(Replace);

        base.AcceptChildren(ref visitor);
    }
}
