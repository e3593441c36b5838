/*
 * Holds an index name and an ordered list of AlterRouteNode items under one statement node. Both
 * are children that take this node as their parent. The list is created on first access.
 * AcceptChildren visits the name, then the non-null items, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterIndexStatement3 : Statement
{
    private OwnedList<AlterRouteNode> indexItems;
    private SimpleName indexName;

    [Child]
    internal SimpleName IndexName
    {
        get => indexName;
        set
        {
            indexName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<AlterRouteNode> IndexItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => indexItems ??= new (this);
    }

    public override string NodeName => StringResolver.GetString(-322552994);

    public AlterIndexStatement3(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (indexName != null)
            visitor.Visit(indexName);
        if (indexItems != null)
            foreach (var item in indexItems)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
