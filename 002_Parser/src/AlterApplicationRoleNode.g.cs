using Parser.Base;

internal sealed class AlterApplicationRoleNode : AstNode
{
    private Parser.TSQL.Base.AlterApplicationRoleItemType _AlterApplicationRoleItemType;
    private SimpleName _Left;
    private SimpleName _Right;
    private QuotedStringLiteral _Option;

    public AlterApplicationRoleNode(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.AlterApplicationRoleItemType GetItemType() => _AlterApplicationRoleItemType;
    internal void                                          SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType alterApplicationRoleItemType) { _AlterApplicationRoleItemType = alterApplicationRoleItemType; }

    [Child] internal SimpleName Left  { get => _Left;  set { _Left  = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName Right { get => _Right; set { _Right = value; value?.SetParentNode(this); } }
    [Child] internal QuotedStringLiteral Option { get => _Option; set { _Option = value; value?.SetParentNode(this); } }

    public override string NodeName => "TirAlterApplicationRole";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left   != null) visitor.Visit(Left);
        if (Right  != null) visitor.Visit(Right);
        if (Option != null) visitor.Visit(Option);
        base.AcceptChildren(ref visitor);
    }
}
