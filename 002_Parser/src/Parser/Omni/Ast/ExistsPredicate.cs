/*
 * EXISTS predicate modelled as a specific function whose only own child is a subquery.
 * Initializing Query links the subquery to this node, and traversal visits it before the base
 * function's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExistsPredicate : SpecificFunction
{
    private Subquery _query;

    public ExistsPredicate(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Subquery Query
    {
        get => _query;
        init
        {
            _query = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExistsPredicate);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Query != null) visitor.Visit(Query);
        base.AcceptChildren(ref visitor);
    }
}
