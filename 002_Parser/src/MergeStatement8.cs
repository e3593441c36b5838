/*
 * Merge statement node that implements the data-modifier and merge interfaces and holds ten single
 * children plus an owned list of when-clauses. Every single-child setter parents the new node to
 * this statement, and the Actions list is created lazily with this statement as owner.
 * AcceptChildren walks Target through QueryOption in declaration order and then each non-null
 * action in list order, so a visitor that relies on order sees the when-clauses last.
 */
#pragma warning disable nullable

internal sealed class MergeStatement8 : global::Parser.TSQL.Base.Ast.Statement, global::IDataModifier, global::Parser.Base.Interfaces.Ast.IMerge
{
    private global::Parser.Base.OwnedList<global::MergeWhenClause> _actions;
    private global::ListNode _target;
    private global::FullyQualifiedNameNode _source;
    private global::TableSourceNode _predicate;
    private global::SqlExpression _alias;
    private global::ToggleOptionNode _whenMatched;
    private global::WithOptions _whenNotMatched;
    private global::SimpleName _subquery;
    private global::ForClauseNode _filter;
    private global::MultiListNode _ordering;
    private global::Parser.TSQL.Base.Ast.OptionClause _queryOption;

    public MergeStatement8(global::Parser.Base.TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Target is declared public, unlike the other children, so it is the one child property
    /// visible wherever the class itself is.
    /// </summary>
    [global::Parser.Base.Child]
    public global::ListNode Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::FullyQualifiedNameNode Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::TableSourceNode Predicate
    {
        get => _predicate;
        set { _predicate = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SqlExpression Alias
    {
        get => _alias;
        set { _alias = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::ToggleOptionNode WhenMatched
    {
        get => _whenMatched;
        set { _whenMatched = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::WithOptions WhenNotMatched
    {
        get => _whenNotMatched;
        set { _whenNotMatched = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SimpleName Subquery
    {
        get => _subquery;
        set { _subquery = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::ForClauseNode Filter
    {
        get => _filter;
        set { _filter = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::MultiListNode Ordering
    {
        get => _ordering;
        set { _ordering = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.TSQL.Base.Ast.OptionClause QueryOption
    {
        get => _queryOption;
        set { _queryOption = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Actions has no setter, so clauses are added to the lazily created list that this statement
    /// owns, and the list is allocated the first time it is read even if it stays empty.
    /// </summary>
    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::MergeWhenClause> Actions
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _actions ??= new global::Parser.Base.OwnedList<global::MergeWhenClause>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322516788);

    /// <summary>
    /// The ten single children are each tested for null before visiting, and the action loop also
    /// skips null entries, so a list holding nulls is tolerated.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (Predicate != null)
            visitor.Visit(Predicate);
        if (Alias != null)
            visitor.Visit(Alias);
        if (WhenMatched != null)
            visitor.Visit(WhenMatched);
        if (WhenNotMatched != null)
            visitor.Visit(WhenNotMatched);
        if (Subquery != null)
            visitor.Visit(Subquery);
        if (Filter != null)
            visitor.Visit(Filter);
        if (Ordering != null)
            visitor.Visit(Ordering);
        if (QueryOption != null)
            visitor.Visit(QueryOption);
        // Reading Actions here creates the list if it was never used, so the null test always
        // passes and an empty list simply yields no visits.
        if (Actions != null)
            foreach (var item in Actions)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
