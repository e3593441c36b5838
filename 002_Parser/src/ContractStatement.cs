/*
 * Statement node that wraps one simple name, Inner, parenting it on assignment and visiting it
 * only when it is set.
 */
#pragma warning disable nullable

internal sealed class ContractStatement : global::Parser.TSQL.Base.Ast.Statement
{
    private global::SimpleName _inner;

    public ContractStatement(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::SimpleName Inner
    {
        get => _inner;
        // Clearing Inner with null leaves the old node's parent link untouched.
        set { _inner = value; value?.SetParentNode(this); }
    }

    public override string NodeName => global::StringResolver.GetString(-322556408);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
            visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
