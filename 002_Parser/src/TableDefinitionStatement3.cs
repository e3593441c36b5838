/*
 * Node describing the option clauses that may follow a table definition in one SQL dialect. It
 * holds a suffix kind as a plain enum field, plus twelve optional single children, each of its own
 * clause node type. Every child setter stores the node and makes this statement its parent, so the
 * tree can be walked upward. AcceptChildren visits the children in property declaration order and
 * ends with the base node's children; no child is a list, so traversal allocates nothing.
 */
#pragma warning disable CS1591

using Parser.Base;
using Parser.Base.Interfaces;

internal sealed class TableDefinitionStatement3 : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public TableDefinitionStatement3(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Reads _relationType, which holds the enum's default value until SetSuffixType runs;
    /// traversal never looks at it.
    /// </summary>
    internal Parser.Db2.TableSuffixType GetSuffixType()
    {
        return _relationType;
    }

    internal void SetSuffixType(Parser.Db2.TableSuffixType value)
    {
        _relationType = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// Property and field names differ throughout this class: TypeSpec is held in _viewName,
    /// DataSpec in _viewOptions, Check in _alias, and so on. Trace each property to its field
    /// before editing.
    /// </summary>
    [Parser.Base.Child]
    internal OrganizeByClause TypeSpec
    {
        get
        {
            return _viewName;
        }
        // Assigning null clears the slot, and nothing here changes the parent of the node
        // previously stored. The same rule applies to every setter below.
        set
        {
            this._viewName = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal DataCaptureClause DataSpec
    {
        get
        {
            return _viewOptions;
        }
        set
        {
            this._viewOptions = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal CompositeNode2 Check
    {
        get
        {
            return _alias;
        }
        set
        {
            this._alias = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal DistributeByClause Computed
    {
        get
        {
            return _commentOn;
        }
        set
        {
            this._commentOn = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal NamespaceHolderNode FileGroup
    {
        get
        {
            return _labelOn;
        }
        set
        {
            this._labelOn = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal CompressionNode Index
    {
        get
        {
            return _grantSpc;
        }
        set
        {
            this._grantSpc = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Partition holds a comment node in _language; the declared type, not the property name,
    /// decides what can be stored here.
    /// </summary>
    [Parser.Base.Child]
    internal CommentNode Partition
    {
        get
        {
            return _language;
        }
        set
        {
            this._language = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal PlaceholderNode9 Storage
    {
        get
        {
            return _selectStmt;
        }
        set
        {
            this._selectStmt = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SimpleNode2 Encryption
    {
        get
        {
            return _lockingConstraint;
        }
        set
        {
            this._lockingConstraint = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal CcsidNode Filter
    {
        get
        {
            return _bodyT;
        }
        set
        {
            this._bodyT = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal ExpressionHolder3 Reference
    {
        get
        {
            return _bodyZOS;
        }
        set
        {
            this._bodyZOS = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// ForeignKey holds an item list node as one single child, not as an owned list, so this
    /// statement visits it once as a whole.
    /// </summary>
    [Parser.Base.Child]
    internal ItemListNode4 ForeignKey
    {
        get
        {
            return _withCheck;
        }
        set
        {
            this._withCheck = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322518959);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visit order is TypeSpec, DataSpec, Check, Computed, FileGroup, Index, Partition,
        // Storage, Encryption, Filter, Reference, ForeignKey. Nulls are skipped, so a sparse
        // definition visits only the clauses present. A new child property needs a matching step
        // here, or visitors will never reach it.
        if (TypeSpec != null)
        {
            visitor.Visit(TypeSpec);
        }
        if (DataSpec != null)
        {
            visitor.Visit(DataSpec);
        }
        if (Check != null)
        {
            visitor.Visit(Check);
        }
        if (Computed != null)
        {
            visitor.Visit(Computed);
        }
        if (FileGroup != null)
        {
            visitor.Visit(FileGroup);
        }
        if (Index != null)
        {
            visitor.Visit(Index);
        }
        if (Partition != null)
        {
            visitor.Visit(Partition);
        }
        if (Storage != null)
        {
            visitor.Visit(Storage);
        }
        if (Encryption != null)
        {
            visitor.Visit(Encryption);
        }
        if (Filter != null)
        {
            visitor.Visit(Filter);
        }
        if (Reference != null)
        {
            visitor.Visit(Reference);
        }
        if (ForeignKey != null)
        {
            visitor.Visit(ForeignKey);
        }
        // Base children come after every clause, so visitors see this node's own clauses first.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    /// <summary>
    /// Suffix kind; it is not a child node, so visitors never receive it.
    /// </summary>
    private Parser.Db2.TableSuffixType _relationType;

    private OrganizeByClause _viewName;

    private DataCaptureClause _viewOptions;

    private CompositeNode2 _alias;

    private DistributeByClause _commentOn;

    private NamespaceHolderNode _labelOn;

    private CompressionNode _grantSpc;

    private CommentNode _language;

    private PlaceholderNode9 _selectStmt;

    private SimpleNode2 _lockingConstraint;

    private CcsidNode _bodyT;

    private ExpressionHolder3 _bodyZOS;

    private ItemListNode4 _withCheck;

    #endregion
}
