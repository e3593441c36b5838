using Parser.Base;

internal sealed class PairNode4 : AstNode
{
    private IdentifierExpression _First;
    private StringLiteralNode _Second;

    public PairNode4(TextRange textRange) : base(textRange) { }

    [Child] internal IdentifierExpression First { get => _First; set { _First = value; value?.SetParentNode(this); } }
    [Child] internal StringLiteralNode Second { get => _Second; set { _Second = value; value?.SetParentNode(this); } }

    public override string NodeName => "NextValueForOverClause";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        base.AcceptChildren(ref visitor);
    }
}
