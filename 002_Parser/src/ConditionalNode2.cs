/*
 * One Service Broker option of a BEGIN DIALOG / broker priority list: CONTRACT_NAME in Source,
 * LOCAL_SERVICE_NAME in Target, REMOTE_SERVICE_NAME in Alias and PRIORITY_LEVEL in Range. The
 * node records no option kind, so the filled slot tells which option was read; ANY and DEFAULT
 * leave every slot empty. Each setter parents its child, and traversal visits the slots in order.
 */
using Parser.Base;

internal sealed class ConditionalNode2 : AstNode
{
    private SimpleName _source;
    private SimpleName _target;
    private QuotedStringLiteral _alias;
    private NumericLiteral _range;

    public ConditionalNode2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Alias
    {
        get => _alias;
        set { _alias = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral Range
    {
        get => _range;
        set { _range = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ConditionalNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null) visitor.Visit(Source);
        if (Target != null) visitor.Visit(Target);
        if (Alias != null) visitor.Visit(Alias);
        if (Range != null) visitor.Visit(Range);
        base.AcceptChildren(ref visitor);
    }
}
