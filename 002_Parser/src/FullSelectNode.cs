/*
 * Represents a full select and converts it into a Subquery for the dialect-neutral model. The
 * stored FullSelectType decides which child holds the query body: a nested FullSelectNode for a
 * parenthesized fullselect, or a SelectBlockNode for a subselect. Each child setter records this
 * node as the child's parent. BuildSubquery recurses through nested fullselects, so the type and
 * the matching child must be set before conversion.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Omni;
using Parser.Omni.Ast;

internal sealed class FullSelectNode : AstNode
{
    private FullSelectType                 _type;
    private OwnedList<SetOperationNode2>?  _queries;
    private FullSelectNode?                _query;
    private SelectBlockNode?               _subselect;
    private ValuesClauseNode?              _trailingClause;
    private OrderByNode?                   _orderByClause;
    private Db2ExpressionWrapper?          _offset;
    private ExpressionWrapper3?            _fetchClause;
    private TransactionIsolationNode?      _options;

    public FullSelectNode(TextRange range) : base(range) { }

    internal Subquery BuildSubquery()
    {
        // A Values-type select is rejected here, before any Subquery object is built.
        if (GetQueryType() == FullSelectType.Values) throw new NotImplementedException(StringResolver.GetString(-322513895));

        // Only one body member is filled for each type. For Subselect, QueryBlock is converted and
        // InnerSubquery stays null. For ParenthesizedFullselect, the nested node is converted
        // recursively and Type becomes Nested. Any other type gives a Simple subquery with neither
        // member set. The chosen child is dereferenced without a null check.
        var res = new Subquery(TextRange)
                  {
                      Type       = GetQueryType() == FullSelectType.ParenthesizedFullselect ? SubqueryType.ParenthesizedSubquery : SubqueryType.QueryBlock,
                      QueryBlock = GetQueryType() == FullSelectType.Subselect ? QueryBlock.ToOmniQueryBlock() : null,
                      InnerSubquery = GetQueryType() == FullSelectType.ParenthesizedFullselect ? ParenthesizedFullSelect.BuildSubquery() : null,
                      OrderBy = OrderByClause?.ToOrderByClause()
                  };

        // JoinedQueries creates an empty list on first access, so a select with no joined queries
        // gets an empty array, not null.
        res.JoinedQueries = JoinedQueries.Select(a => a.ToJoinedQueryBlock()).ToArray();
        // A RowLimitingClause is created only when an offset or a fetch was parsed; if only one is
        // present, the other limit stays null.
        if (OffsetClause is not null || FetchClause is not null)
        {
            res.RowLimiting = new RowLimitingClause(TextRange);
            res.RowLimiting.Offset = OffsetClause?.Operand?.AsOmniExpression();
            res.RowLimiting.Count = FetchClause?.Expression?.AsOmniExpression();
        }

        return res;
    }
    internal FullSelectType GetQueryType() => _type;
    internal void           SetQueryType(FullSelectType value) { _type = value; }

    [Child]
    internal FullSelectNode? ParenthesizedFullSelect
    {
        get => _query;
        set
        {
            _query = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SelectBlockNode? QueryBlock
    {
        get => _subselect;
        set
        {
            _subselect = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ValuesClauseNode? TrailingClause
    {
        get => _trailingClause;
        set
        {
            _trailingClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OrderByNode? OrderByClause
    {
        get => _orderByClause;
        set
        {
            _orderByClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Db2ExpressionWrapper? OffsetClause
    {
        get => _offset;
        set
        {
            _offset = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ExpressionWrapper3? FetchClause
    {
        get => _fetchClause;
        set
        {
            _fetchClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal TransactionIsolationNode? Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SetOperationNode2> JoinedQueries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The list is created on first read, with this node as its owner. AcceptChildren reads
            // the field directly, so visiting never creates it.
            _queries ??= new OwnedList<SetOperationNode2>(this);

            return _queries;
        }
    }

    public override string NodeName => "FullSelect";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in a fixed order: nested select, query block, trailing clause,
        // order by, offset, fetch, options, then joined queries with null entries skipped.
        if (_query is not null) visitor.Visit(_query);
        if (_subselect is not null) visitor.Visit(_subselect);
        if (_trailingClause is not null) visitor.Visit(_trailingClause);
        if (_orderByClause is not null) visitor.Visit(_orderByClause);
        if (_offset is not null) visitor.Visit(_offset);
        if (_fetchClause is not null) visitor.Visit(_fetchClause);
        if (_options is not null) visitor.Visit(_options);

        if (_queries is not null)
            foreach (SetOperationNode2 item in _queries)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
