/*
 * A T-SQL statement with an 'all' flag and a lazily created list of fully qualified names owned by
 * this node. Visitors see each non-null name in order, then the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class TableListStatement : Parser.TSQL.Base.Ast.Statement
{
    private bool all;
    private OwnedList<FullyQualifiedNameNode> items;

    public TableListStatement(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetAll() => this.all;

    internal void SetAll(bool value) => this.all = value;

    [Child] internal OwnedList<FullyQualifiedNameNode> Items 
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.items ?? (this.items = new OwnedList<FullyQualifiedNameNode>(this));
    }

    public override string NodeName => StringResolver.GetString(-322537356);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Items here creates the list if it did not exist, so even an untouched node holds
        // an empty list after a visit.
        if (Items != null)
            foreach (var item in Items)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
