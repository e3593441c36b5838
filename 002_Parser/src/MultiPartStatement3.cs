/*
 * Statement node with eight optional child slots: a simple name at the head, five expressions,
 * another simple name in sixth place, and a final expression. Every setter makes this statement
 * the parent of the assigned node. AcceptChildren visits the slots in declaration order and skips
 * the empty ones.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Nodo Semántico Usado para crear Alter Table
internal sealed class MultiPartStatement3 : Statement
{
    public MultiPartStatement3(TextRange textRange) : base(textRange)
    {

    }
    /// <summary>
    /// The two name slots are typed SimpleName while the rest accept any SqlExpression, so only a
    /// simple name can be assigned at Head and Sixth.
    /// </summary>
    private SimpleName head;
    private SqlExpression first;
    private SqlExpression second;
    private SqlExpression third;
    private SqlExpression fourth;
    private SqlExpression fifth;
    private SimpleName sixth;
    private SqlExpression seventh;

    [Child]
    internal SimpleName Head
    {
        get
        {
            return this.head;
        }
        set
        {
            this.head = value;
            // Assigning null clears the slot without touching any parent link, and the node that
            // held the slot before is dropped without a call on it.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression First
    {
        get
        {
            return this.first;
        }
        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Second
    {
        get
        {
            return this.second;
        }
        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Third
    {
        get
        {
            return this.third;
        }
        set
        {
            this.third = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Fourth
    {
        get
        {
            return this.fourth;
        }
        set
        {
            this.fourth = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Fifth
    {
        get
        {
            return this.fifth;
        }
        set
        {
            this.fifth = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Sixth
    {
        get
        {
            return this.sixth;
        }
        set
        {
            this.sixth = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Seventh
    {
        get
        {
            return this.seventh;
        }
        set
        {
            this.seventh = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticAlterTable";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        // The visitor receives Head, First through Fifth, Sixth and Seventh in this sequence, so
        // reordering these blocks changes which child it sees first.
        if (this.Head != null)
        {

            visitor.Visit(this.Head);

        }

        if (this.First != null)
        {

            visitor.Visit(this.First);

        }

        if (this.Second != null)
        {

            visitor.Visit(this.Second);

        }

        if (this.Third != null)
        {

            visitor.Visit(this.Third);

        }

        if (this.Fourth != null)
        {

            visitor.Visit(this.Fourth);

        }

        if (this.Fifth != null)
        {

            visitor.Visit(this.Fifth);

        }

        if (this.Sixth != null)
        {

            visitor.Visit(this.Sixth);

        }

        if (this.Seventh != null)
        {

            visitor.Visit(this.Seventh);

        }

        // The base class visits its own children only after all eight slots.
        base.AcceptChildren(ref visitor);
    }
}
