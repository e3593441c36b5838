using Parser.Base;

internal sealed class ListStatementNode2 : Parser.TSQL.Base.Ast.Statement
{
    private OwnedList<ResourcePoolItemNode2> _Items;
    private SimpleName _Target;

    public ListStatementNode2(TextRange textRange) : base(textRange) { }

    [Child] internal SimpleName Target { get => _Target; set { _Target = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<ResourcePoolItemNode2> Items { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Items ?? (_Items = new OwnedList<ResourcePoolItemNode2>(this)); }

    public override string NodeName => "RefreshMetadataProcCall";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (Items != null)
        {
            var _loop_ = Items;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
