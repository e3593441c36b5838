/*
 * A rowset table source (OPENROWSET and its kin): the OptionClause of the node that holds it. The
 * rowset function is KeyTarget, the alias Header and the column aliases after it Items.
 */
using Parser.Base;

internal sealed class CompoundNode : AstNode
{
    public CompoundNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal RowsetFunctionNode KeyTarget
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Header
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SimpleName> Items => field ??= new OwnedList<SimpleName>(this);

    public override string NodeName => nameof(CompoundNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (KeyTarget != null) visitor.Visit(KeyTarget);
        if (Header != null) visitor.Visit(Header);
        foreach (var item in Items)
            visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
