/*
 * T-SQL node for a full-text search function call. The function kind is plain state, while the
 * language, search key, search value, options, query name and a lazily created column list are
 * children parented to or owned by this node. AcceptChildren visits the five single children in
 * declared order, then each non-null column, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;
internal sealed class FullTextSearchNode : AstNode
{
    /// <summary>
    /// Function kind, read and written only via GetFunctionType and SetFunctionType; it is not part
    /// of the tree and is never visited.
    /// </summary>
    private FullTextSearchFunctionType _functionType;
    private OwnedList<FullyQualifiedNameNode> _columns;
    private FullyQualifiedNameNode _language;
    private SqlExpression _searchKey;
    private SqlExpression _searchValue;
    private SqlExpression _options;
    private SimpleName _query;
    public FullTextSearchNode(TextRange range) : base(range)
    {
    }
    internal FullTextSearchFunctionType GetFunctionType()
    {
        return _functionType;
    }
    internal void SetFunctionType(FullTextSearchFunctionType value)
    {
        _functionType = value;
    }
    [Child]
    internal FullyQualifiedNameNode Language
    {
        get => _language; 
        set
        {
            _language = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression SearchKey
    {
        get => _searchKey; 
        set
        {
            _searchKey = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression SearchValue
    {
        get => _searchValue; 
        set
        {
            _searchValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression Options
    {
        get => _options; 
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Query
    {
        get => _query; 
        set
        {
            _query = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Columns is created empty, owned by this node, the first time it is read, so callers can add
    /// columns without a null check.
    /// </summary>
    [Child]
    internal OwnedList<FullyQualifiedNameNode> Columns => _columns ??= new(this);
    public override string NodeName => "FULL TEXT FUNCTION";
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Language != null)
            visitor.Visit(Language);
        if (SearchKey != null)
            visitor.Visit(SearchKey);
        if (SearchValue != null)
            visitor.Visit(SearchValue);
        if (Options != null)
            visitor.Visit(Options);
        if (Query != null)
            visitor.Visit(Query);
        if (Columns != null)
        {
            foreach (var child in Columns)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
