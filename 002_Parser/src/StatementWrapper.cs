/*
 * A Teradata statement that holds another statement, as EXPLAIN does: the wrapper spans the
 * leading keyword and the inner statement, which is its only child.
 */
using Parser.Base;

internal sealed class StatementWrapper : Parser.Teradata.Ast.Statement
{
    private Parser.Teradata.Ast.Statement _inner;

    public StatementWrapper(TextRange range) : base(range)
    {
    }

    [Child]
    internal Parser.Teradata.Ast.Statement Inner
    {
        get => _inner;
        set
        {
            _inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(StatementWrapper);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
            visitor.Visit(Inner);

        base.AcceptChildren(ref visitor);
    }
}
