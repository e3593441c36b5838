/*
 * Node wrapping one statement child, with an internal rather than public constructor. Setting the
 * child reparents it here, and traversal visits it, when set, before the base node's children.
 */
using Parser.Base;

#nullable enable
internal sealed class SingleStatementNode : AstNode
{
    private FullyQualifiedNameNode statement;
    internal SingleStatementNode(TextRange a) : base(a)
    {
    }
    [Child]
    internal FullyQualifiedNameNode Statement
    {
        set
        {
            this.statement = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.statement;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322553438);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Statement != null) { a.Visit(this.Statement); }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
