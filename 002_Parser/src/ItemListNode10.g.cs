using Parser.Base;

internal sealed class ItemListNode10 : AstNode
{
    private OwnedList<ExternalTableStatement> _Items;

    public ItemListNode10(TextRange textRange) : base(textRange) { }
    [Child] internal OwnedList<ExternalTableStatement> Items { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Items ?? (_Items = new OwnedList<ExternalTableStatement>(this)); }
    public override string NodeName => "IntoGroupings";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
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
