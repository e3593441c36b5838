/*
 * A Db2 VALUES clause: its rows in order.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Keeps the rows in an ordered list owned by this clause and visits each non-null row in order
/// before the base node.
/// </summary>
internal sealed class ValuesClauseNode : AstNode
{
    private OwnedList<ExpressionListNode4> _rows;

    public ValuesClauseNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<ExpressionListNode4> Rows => _rows ??= new OwnedList<ExpressionListNode4>(this);

    public override string NodeName => nameof(ValuesClauseNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Uses Rows, so walking a clause without rows creates an empty list.
        foreach (var item in Rows)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
