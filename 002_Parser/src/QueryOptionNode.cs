/*
 * One query hint of an OPTION clause (OptionClause.Options): LABEL = 'text' with the label in
 * FirstChild, or a query hint in SecondChild; the kind is held as its type.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class QueryOptionNode : AstNode
{
    private QueryOptionType _optionType;
    private QuotedStringLiteral _firstChild;
    private QueryOptionsNode2 _secondChild;

    public QueryOptionNode(TextRange textRange) : base(textRange)
    {
    }

    internal QueryOptionType GetOptionType() => _optionType;

    internal void SetOptionType(QueryOptionType value) => _optionType = value;

    [Child]
    internal QuotedStringLiteral FirstChild
    {
        get => _firstChild;
        set { _firstChild = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QueryOptionsNode2 SecondChild
    {
        get => _secondChild;
        set { _secondChild = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(QueryOptionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstChild != null) visitor.Visit(FirstChild);
        if (SecondChild != null) visitor.Visit(SecondChild);
        base.AcceptChildren(ref visitor);
    }
}
