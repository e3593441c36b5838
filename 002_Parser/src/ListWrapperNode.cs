/*
 * A DBCC clause with one expression argument, held in Clause.
 */
using Parser.Base;

internal sealed class ListWrapperNode : AstNode
{
    private SqlExpression _clause;

    public ListWrapperNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Clause
    {
        get => _clause;
        // Setting a clause also makes this node its parent; assigning null just clears the field.
        set { _clause = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ListWrapperNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visits the clause only when one is set, and does so before the base class's children.
        if (Clause != null) visitor.Visit(Clause);
        base.AcceptChildren(ref visitor);
    }
}
