/*
 * A T-SQL statement with one optional simple-name child. Assigning the child records this node as
 * its parent, and visitors see it, if set, before the base class's children.
 */
using Parser.Base;

internal sealed class SingleChildStatement5 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName child;

    public SingleChildStatement5(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal SimpleName Child 
    {
        get => this.child;
        set
        {
            this.child = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322563010);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
            visitor.Visit(Child);

        base.AcceptChildren(ref visitor);
    }
}
