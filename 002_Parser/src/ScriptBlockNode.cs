/*
 * Node with nine optional single-child slots, eight of them quoted string literals and the
 * seventh, Extra, a qualified name, plus a lazily created list of OpenRowsetBulkNode children.
 * Each setter makes this node the parent of the assigned child. AcceptChildren visits the slots in
 * declaration order, then the list entries, skipping nulls, and finally the base class children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Nodo semántico temporal que crea JOIN 
internal sealed class ScriptBlockNode : AstNode
{
    public ScriptBlockNode(TextRange textRange) : base(textRange)
    {

    }
    /// <summary>
    /// Left null until Items is first read; the getter then creates a list owned by this node and
    /// returns that same instance afterwards.
    /// </summary>
    private OwnedList<OpenRowsetBulkNode> items;
    private QuotedStringLiteral firstPart;
    private QuotedStringLiteral secondPart;
    private QuotedStringLiteral thirdPart;
    private QuotedStringLiteral fourthPart;
    private QuotedStringLiteral fifthPart;
    private QuotedStringLiteral sixthPart;
    /// <summary>
    /// Extra sits between SixthPart and EighthPart and is the only slot that takes a qualified name
    /// instead of a quoted string.
    /// </summary>
    private FullyQualifiedNameNode extra;
    private QuotedStringLiteral eighthPart;
    private QuotedStringLiteral ninthPart;

    [Child]
    internal QuotedStringLiteral FirstPart
    {
        get
        {
            return this.firstPart;
        }
        set
        {
            this.firstPart = value;
            // A null assignment clears the slot without any parent call, and a replaced literal is
            // dropped without one either.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral SecondPart
    {
        get
        {
            return this.secondPart;
        }
        set
        {
            this.secondPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral ThirdPart
    {
        get
        {
            return this.thirdPart;
        }
        set
        {
            this.thirdPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral FourthPart
    {
        get
        {
            return this.fourthPart;
        }
        set
        {
            this.fourthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral FifthPart
    {
        get
        {
            return this.fifthPart;
        }
        set
        {
            this.fifthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral SixthPart
    {
        get
        {
            return this.sixthPart;
        }
        set
        {
            this.sixthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Extra
    {
        get
        {
            return this.extra;
        }
        set
        {
            this.extra = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral EighthPart
    {
        get
        {
            return this.eighthPart;
        }
        set
        {
            this.eighthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral NinthPart
    {
        get
        {
            return this.ninthPart;
        }
        set
        {
            this.ninthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<OpenRowsetBulkNode> Items
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.items ?? (this.items = new OwnedList<OpenRowsetBulkNode>(this));
        }
    }

    public override string NodeName => "SemanticCreateJoin";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        // The visitor sees FirstPart through SixthPart, then Extra, then EighthPart and NinthPart,
        // matching the declaration order of the slots.
        if (this.FirstPart != null)
        {

            visitor.Visit(this.FirstPart);

        }

        if (this.SecondPart != null)
        {

            visitor.Visit(this.SecondPart);

        }

        if (this.ThirdPart != null)
        {

            visitor.Visit(this.ThirdPart);

        }

        if (this.FourthPart != null)
        {

            visitor.Visit(this.FourthPart);

        }

        if (this.FifthPart != null)
        {

            visitor.Visit(this.FifthPart);

        }

        if (this.SixthPart != null)
        {

            visitor.Visit(this.SixthPart);

        }

        if (this.Extra != null)
        {

            visitor.Visit(this.Extra);

        }

        if (this.EighthPart != null)
        {

            visitor.Visit(this.EighthPart);

        }

        if (this.NinthPart != null)
        {

            visitor.Visit(this.NinthPart);

        }

        // Reading Items creates the list if it does not exist yet, so a visit leaves an empty
        // owned list on a node that had none.
        if (this.Items != null)
        {

            foreach (var child in this.Items)
            {

                // Null entries in the list are skipped rather than passed to the visitor.
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }

        // Base class children come after the list entries.
        base.AcceptChildren(ref visitor);
    }
}
