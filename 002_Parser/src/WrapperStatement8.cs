/*
 * Statement node with one optional simple-name child. Its setter makes this node the parent of the
 * assigned name. AcceptChildren visits that name, when present, before the base class children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Nodo Semántico Usado para crear Alter Index
internal sealed class WrapperStatement8 : Statement
{
    public WrapperStatement8(TextRange textRange) : base(textRange)
    {

    }
    private SimpleName inner;

    [Child]
    internal SimpleName Inner
    {
        get
        {
            return this.inner;
        }
        set
        {
            this.inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticAlterIndex";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.Inner != null)
        {

            visitor.Visit(this.Inner);

        }

        base.AcceptChildren(ref visitor);
    }
}
