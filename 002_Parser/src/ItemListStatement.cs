/*
 * A statement made only of an owned list of fully qualified names, created on first access.
 * Visiting passes each non-null name in list order, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ItemListStatement : Statement
{
    public ItemListStatement(TextRange location) : base(location) {}

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Items => field ?? (field = new(this));

    public override string NodeName => StringResolver.GetString(-322559978);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Items != null) foreach(var child in Items)
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
