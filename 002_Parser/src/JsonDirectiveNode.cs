/*
 * One directive of a FOR JSON clause (the Items of the node in ForClauseNode.g.cs): its kind and, for
 * ROOT ('name'), the value.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class JsonDirectiveNode : AstNode
{
    private JsonDirectiveType _directiveType;
    private QuotedStringLiteral _directiveValue;

    public JsonDirectiveNode(TextRange textRange) : base(textRange)
    {
    }

    internal JsonDirectiveType GetDirectiveType() => _directiveType;

    internal void SetDirectiveType(JsonDirectiveType value) => _directiveType = value;

    [Child]
    internal QuotedStringLiteral DirectiveValue
    {
        get => _directiveValue;
        set { _directiveValue = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(JsonDirectiveNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DirectiveValue != null) visitor.Visit(DirectiveValue);
        base.AcceptChildren(ref visitor);
    }
}
