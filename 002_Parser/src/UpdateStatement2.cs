/*
 * Holds a parsed update statement as a tree node exposed through IDataModifier and IUpdate. Each
 * clause is an optional child in its own field. Assigning a child through its property also points
 * the child's parent back at this statement, so every child can reach the statement.
 * AcceptChildren visits Target through QueryOption in a fixed order, then each entry of Hints,
 * then the base class's children, skipping any left null.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

internal sealed class UpdateStatement2 : Statement, IDataModifier, IUpdate
{
    /// <summary>
    /// Created on first read of Hints and owned by this node; reading it during traversal allocates
    /// the list even if nothing was added.
    /// </summary>
    private OwnedList<UpdateSetItemNode>? _hints;
    private NamedObjectReference _target;
    private ListNode _sources;
    private FullyQualifiedNameNode _filter;
    private RowsetFunctionNode _top;
    private ToggleOptionNode _with;
    private ElementListNode _output;
    private ForClauseNode _assignments;
    private MultiListNode _orderBy;
    private TableSourceList _return;
    private WhereClause2 _values;
    private OptionClause _queryOption;

    public UpdateStatement2(TextRange range)
        : base(range)
    {
    }

    /// <summary>
    /// Every child property below follows one pattern: the setter stores the node and calls
    /// SetParentNode on it, while assigning null only clears the field.
    /// </summary>
    [Child]
    internal NamedObjectReference Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Sources is the only public child property here; the others are internal.
    /// </summary>
    [Child]
    public ListNode Sources
    {
        get => _sources;
        set
        {
            _sources = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Filter
    {
        get => _filter;
        set
        {
            _filter = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal RowsetFunctionNode Top
    {
        get => _top;
        set
        {
            _top = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ToggleOptionNode With
    {
        get => _with;
        set
        {
            _with = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ElementListNode Output
    {
        get => _output;
        set
        {
            _output = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ForClauseNode Assignments
    {
        get => _assignments;
        set
        {
            _assignments = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal MultiListNode OrderBy
    {
        get => _orderBy;
        set
        {
            _orderBy = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal TableSourceList Return
    {
        get => _return;
        set
        {
            _return = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal WhereClause2 Values
    {
        get => _values;
        set
        {
            _values = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OptionClause QueryOption
    {
        get => _queryOption;
        set
        {
            _queryOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<UpdateSetItemNode> Hints => _hints ??= new(this);

    /// <inheritdoc/>
    public override string NodeName => "UpdateStatement";

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The order is fixed by this method rather than by where the clauses appear in the text,
        // and the base class's children come last.
        if (this.Target is not null)
            visitor.Visit(this.Target);
        if (this.Sources is not null)
            visitor.Visit(this.Sources);
        if (this.Filter is not null)
            visitor.Visit(this.Filter);
        if (this.Top is not null)
            visitor.Visit(this.Top);
        if (this.With is not null)
            visitor.Visit(this.With);
        if (this.Output is not null)
            visitor.Visit(this.Output);
        if (this.Assignments is not null)
            visitor.Visit(this.Assignments);
        if (this.OrderBy is not null)
            visitor.Visit(this.OrderBy);
        if (this.Return is not null)
            visitor.Visit(this.Return);
        if (this.Values is not null)
            visitor.Visit(this.Values);
        if (this.QueryOption is not null)
            visitor.Visit(this.QueryOption);
        // Null entries in the list are skipped rather than passed to the visitor.
        if (this.Hints is not null)
            foreach (var nd in this.Hints)
            {
                if (nd is not null)
                    visitor.Visit(nd);
            }
        base.AcceptChildren(ref visitor);
    }
}
