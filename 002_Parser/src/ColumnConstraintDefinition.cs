/*
 * Node with four optional children of unrelated types: a qualified name, a period specification,
 * an argument list and a table sample clause. Each setter stores its node and sets this node as
 * the parent. Traversal visits them in declaration order, skipping nulls, and finishes with the
 * base node's children. It carries no flags and no lists.
 */
#pragma warning disable CS1591

internal sealed class ColumnConstraintDefinition : Parser.Base.AstNode
{
    public ColumnConstraintDefinition(Parser.Base.TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Backed by _catalogLocation; the other three properties use _entryPoint, _package and _from.
    /// </summary>
    [Parser.Base.Child]
    internal QualifiedName2 ConstraintSpec
    {
        get
        {
            return _catalogLocation;
        }
        // Assigning null empties the field; the node previously held is not touched here.
        set
        {
            this._catalogLocation = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal PeriodSpecification DefaultSpec
    {
        get
        {
            return _entryPoint;
        }
        set
        {
            this._entryPoint = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal ArgumentListNode2 NameSpec
    {
        get
        {
            return _package;
        }
        set
        {
            this._package = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal TableSampleClause2 CollationSpec
    {
        get
        {
            return _from;
        }
        set
        {
            this._from = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322515408);
        }
    }

    /// <summary>
    /// Visit order is ConstraintSpec, DefaultSpec, NameSpec, CollationSpec; changing it changes
    /// what order-sensitive visitors observe.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ConstraintSpec != null)
        {
            visitor.Visit(ConstraintSpec);
        }
        if (DefaultSpec != null)
        {
            visitor.Visit(DefaultSpec);
        }
        if (NameSpec != null)
        {
            visitor.Visit(NameSpec);
        }
        if (CollationSpec != null)
        {
            visitor.Visit(CollationSpec);
        }
        base.AcceptChildren(ref visitor);
    }

    private QualifiedName2 _catalogLocation;

    private PeriodSpecification _entryPoint;

    private ArgumentListNode2 _package;

    private TableSampleClause2 _from;
}
