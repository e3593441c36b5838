/*
 * One item of a Sybase table body read by ParseTableItem: its item type says which child is set:
 * Definition for a table constraint, Inner for a column set, Extra for a PERIOD FOR SYSTEM_TIME,
 * Options for a column definition, CheckClause for a computed column.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class WrapperNode6 : AstNode
{
    private TableItemType _tableItemType;
    private AlterTableConstraint _definition;
    private UnaryWrapperNode _inner;
    private PairNode10 _extra;
    private ClauseListNode2 _options;
    private MultiClauseNode _checkClause;

    public WrapperNode6(TextRange textRange) : base(textRange)
    {
    }

    internal TableItemType GetTableItemType() => _tableItemType;

    internal void SetTableItemType(TableItemType value) => _tableItemType = value;

    [Child]
    internal AlterTableConstraint Definition
    {
        get => _definition;
        set { _definition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal UnaryWrapperNode Inner
    {
        get => _inner;
        set { _inner = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairNode10 Extra
    {
        get => _extra;
        set { _extra = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ClauseListNode2 Options
    {
        get => _options;
        set { _options = value; value?.SetParentNode(this); }
    }

    [Child]
    internal MultiClauseNode CheckClause
    {
        get => _checkClause;
        set { _checkClause = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(WrapperNode6);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Definition != null)
            visitor.Visit(Definition);
        if (Inner != null)
            visitor.Visit(Inner);
        if (Extra != null)
            visitor.Visit(Extra);
        if (Options != null)
            visitor.Visit(Options);
        if (CheckClause != null)
            visitor.Visit(CheckClause);
        base.AcceptChildren(ref visitor);
    }
}
