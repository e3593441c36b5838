/*
 * Statement with a single optional simple-name child. The setter parents the name to this
 * statement, and AcceptChildren visits it, if set, before the base traversal.
 */
using Parser.Base;

internal sealed class SingleChildStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _child;

    public SingleChildStatement3(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName Child
    {
        get => _child;
        set
        {
            _child = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556269);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
        {
            visitor.Visit(Child);
        }
        base.AcceptChildren(ref visitor);
    }
}
