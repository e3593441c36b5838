/*
 * Models a function naming a sequence, with an optional order-by clause. Both parts are set once,
 * linked to this node and visited sequence name first.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NextValueForFunction : BaseFunctionExpression
{
    private FullName sequenceName;

    private OrderByClause overOrderBy;

    public NextValueForFunction(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName SequenceName
    {
        get => sequenceName;
        init
        {
            sequenceName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public OrderByClause OverOrderBy
    {
        get => overOrderBy;
        init
        {
            overOrderBy = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(NextValueForFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Own children go before the base class's children, so a visitor sees the sequence name
        // ahead of anything BaseFunctionExpression visits.
        if (SequenceName != null)
            visitor.Visit(SequenceName);
        if (OverOrderBy != null)
            visitor.Visit(OverOrderBy);
        base.AcceptChildren(ref visitor);
    }
}
