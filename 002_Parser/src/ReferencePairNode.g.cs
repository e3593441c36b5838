using Parser.Base;

internal sealed class ReferencePairNode : AstNode
{
    private QualifiedName2 _Name;
    private IdentifierExpression _Column;

    public ReferencePairNode(TextRange textRange) : base(textRange) { }

    [Child] internal QualifiedName2 Name { get => _Name; set { _Name = value; value?.SetParentNode(this); } }
    [Child] internal IdentifierExpression Column { get => _Column; set { _Column = value; value?.SetParentNode(this); } }

    public override string NodeName => "NextValueForValue2";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Column != null) visitor.Visit(Column);
        base.AcceptChildren(ref visitor);
    }
}
