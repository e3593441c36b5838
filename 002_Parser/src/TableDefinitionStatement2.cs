/*
 * CREATE STATISTICS name ON table (columns) [WHERE ...] [WITH options]: the statistics name
 * in TableName, the table in TableOptions, the columns, the filter in TableComment and the
 * options in Indexes.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class TableDefinitionStatement2 : Statement
{
    private SimpleName _tableName;
    private FullyQualifiedNameNode _tableOptions;
    private OwnedList<SimpleName> _columns;
    private WhereClause2 _tableComment;
    private OwnedList<StatisticsNode> _indexes;

    public TableDefinitionStatement2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName TableName
    {
        get => _tableName;
        // Each setter stores the child and parents it to this statement; assigning null only
        // empties the slot.
        set { _tableName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode TableOptions
    {
        get => _tableOptions;
        set { _tableOptions = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Built on first read and owned by this statement, so code that adds to it never needs a null
    /// check.
    /// </summary>
    [Child]
    internal OwnedList<SimpleName> Columns => _columns ??= new OwnedList<SimpleName>(this);

    [Child]
    internal WhereClause2 TableComment
    {
        get => _tableComment;
        set { _tableComment = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<StatisticsNode> Indexes => _indexes ??= new OwnedList<StatisticsNode>(this);

    public override string NodeName => nameof(TableDefinitionStatement2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null) visitor.Visit(TableName);
        if (TableOptions != null) visitor.Visit(TableOptions);
        // The list fields are read directly rather than through Columns and Indexes, so traversing
        // a statement with no columns or options allocates nothing; null entries are skipped.
        if (_columns != null)
            foreach (var item in _columns)
                if (item != null) visitor.Visit(item);
        if (TableComment != null) visitor.Visit(TableComment);
        if (_indexes != null)
            foreach (var item in _indexes)
                if (item != null) visitor.Visit(item);
        // The base walk runs after all five child slots, which are visited in the order name,
        // table, columns, filter, options.
        base.AcceptChildren(ref visitor);
    }
}
