/*
 * Statement node holding two optional expression children, Left and Right. Each setter makes this
 * node the parent of the expression it receives. AcceptChildren visits Left, then Right, skipping
 * either when unset, and finishes with the base class children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Nodo semántico usado para identificar Typed Views
internal sealed class ConditionalStatement8 : Statement
{
    public ConditionalStatement8(TextRange textRange) : base(textRange)
    {

    }
    /// <summary>
    /// Both slots accept any SqlExpression, and nothing checks what kind of expression is assigned.
    /// </summary>
    private SqlExpression left;
    private SqlExpression right;

    [Child]
    internal SqlExpression Left
    {
        get
        {
            return this.left;
        }
        set
        {
            this.left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Right
    {
        get
        {
            return this.right;
        }
        set
        {
            this.right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticCreateTypedView";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.Left != null)
        {

            visitor.Visit(this.Left);

        }

        if (this.Right != null)
        {

            visitor.Visit(this.Right);

        }

        base.AcceptChildren(ref visitor);
    }
}
