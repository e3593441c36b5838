using Parser.Base;

internal sealed class OptionsNode : AstNode
{
    private bool _FirstFlag;
    private bool _SecondFlag;
    private OwnedList<EndingClauseItem> _Items;

    public OptionsNode(TextRange textRange) : base(textRange) { }

    internal bool GetFirstFlag()  => _FirstFlag;
    internal void SetFirstFlag(bool firstFlag) { _FirstFlag = firstFlag; }

    internal bool GetSecondFlag() => _SecondFlag;
    internal void SetSecondFlag(bool secondFlag) { _SecondFlag = secondFlag; }

    [Child] internal OwnedList<EndingClauseItem> Items { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Items ?? (_Items = new OwnedList<EndingClauseItem>(this)); }

    public override string NodeName => "NextValueFor";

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
