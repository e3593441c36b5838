/*
 * An ITERATE statement of a Teradata stored-procedure body: the label of the loop to continue is
 * its one child (WrappedNode).
 */
using Parser.Base;

internal sealed class ResultWrapperStatement : Parser.Teradata.Ast.Statement
{
    private IdentifierNode? _wrappedNode;

    public ResultWrapperStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierNode? WrappedNode
    {
        get => _wrappedNode;
        set { _wrappedNode = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ResultWrapperStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (WrappedNode is not null)
            visitor.Visit(WrappedNode);
        base.AcceptChildren(ref visitor);
    }
}
