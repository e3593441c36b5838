/*
 * A Teradata ORDER BY list. Each item is an expression whose negated flag marks DESC; it converts
 * to the neutral OrderByClause with one descendable expression per item, in order.
 */
using System.Linq;
using Parser.Base;
using Parser.Teradata;

internal sealed class OrderByListNode : AstNode
{
    private OwnedList<ConditionalNode> _orderItems;

    public OrderByListNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<ConditionalNode> OrderItems => _orderItems ??= new OwnedList<ConditionalNode>(this);

    internal Parser.Omni.Ast.OrderByClause ToOrderByClause() => new(TextRange)
    {
        Items = OrderItems
            .Select(item => new Parser.Omni.Ast.DescendableExpression(item.TextRange)
            {
                Expressions = [item.Expression.AsOmniExpression()],
                Descending = item.GetIsNegated(),
            })
            .ToArray()
    };

    public override string NodeName => nameof(OrderByListNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var item in OrderItems)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
