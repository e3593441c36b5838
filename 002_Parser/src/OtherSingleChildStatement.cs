/*
 * Same shape as SingleChildStatement3: one optional simple name, parented by its setter and
 * visited ahead of the base traversal. Only the node name lookup tells the two types apart.
 */
using Parser.Base;

internal sealed class OtherSingleChildStatement : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _child;

    public OtherSingleChildStatement(TextRange textRange) : base(textRange) { }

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

    public override string NodeName => StringResolver.GetString(-322537468);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
        {
            visitor.Visit(Child);
        }
        base.AcceptChildren(ref visitor);
    }
}
