/*
 * A T-SQL statement holding a distinct flag and a list of fully qualified names. The list is
 * created on first read with this node as its owner, and visitors see each non-null name in list
 * order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ItemListStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private bool distinct;
    private OwnedList<FullyQualifiedNameNode> items;

    public ItemListStatement3(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetDistinct() => this.distinct;

    internal void SetDistinct(bool value) => this.distinct = value;

    [Child] internal OwnedList<FullyQualifiedNameNode> Items 
    {
        // Reading Items always returns a list, so callers add to it directly, which is why there
        // is no setter.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.items ?? (this.items = new OwnedList<FullyQualifiedNameNode>(this));
    }

    public override string NodeName => StringResolver.GetString(-322537432);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
            foreach (var item in Items)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
