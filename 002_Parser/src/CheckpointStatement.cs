/*
 * Statement node with a single optional expression child, Content, which it parents on assignment
 * and visits only when present.
 */
#pragma warning disable nullable

internal sealed class CheckpointStatement : global::Parser.TSQL.Base.Ast.Statement
{
    private global::SqlExpression _content;

    public CheckpointStatement(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::SqlExpression Content
    {
        get => _content;
        // Assigning null clears the field but does nothing to the previously held child.
        set { _content = value; value?.SetParentNode(this); }
    }

    public override string NodeName => global::StringResolver.GetString(-322532092);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Content != null)
            visitor.Visit(Content);
        base.AcceptChildren(ref visitor);
    }
}
