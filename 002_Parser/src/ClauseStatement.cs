/*
 * A statement with one optional SimpleName child, which takes this node as its parent and is
 * visited before the base children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ClauseStatement : Statement
{
    private SimpleName? _literal;

    public ClauseStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName? Literal
    {
        get => _literal;
        set
        {
            // Null empties the slot, and the walk then skips it.
            _literal = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556882);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Literal != null)
            visitor.Visit(Literal);

        base.AcceptChildren(ref visitor);
    }
}
