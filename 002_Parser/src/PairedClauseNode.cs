/*
 * The argument of a rowset function (RowsetFunctionNode.Argument), such as OPENQUERY
 * (name, 'query'): the name in Source and the string in Destination.
 */
using Parser.Base;

internal sealed class PairedClauseNode : AstNode
{
    private FullyQualifiedNameNode _source;
    private QuotedStringLiteral _destination;

    public PairedClauseNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Destination
    {
        get => _destination;
        set { _destination = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(PairedClauseNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null) visitor.Visit(Source);
        if (Destination != null) visitor.Visit(Destination);
        base.AcceptChildren(ref visitor);
    }
}
