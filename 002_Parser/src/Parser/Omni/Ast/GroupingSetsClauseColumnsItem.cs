/*
 * Wraps one list of column expressions inside a grouping set so that the list is its own node.
 * Setting Expressions links each expression to the wrapper, and AcceptChildren visits them in
 * order, skipping null entries, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Wrapper to let me overload AcceptChildren.
/// </summary>
public sealed class GroupingSetsClauseColumnsItem : AstNode
{
    public GroupingSetsClauseColumnsItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression[]? Expressions
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(GroupingSetsClauseColumnsItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null array visits nothing and goes straight to the base children.
        if (Expressions is not null)
        {
            foreach (var node in Expressions)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
