/*
 * One item of a Sybase CREATE TABLE (the Columns of the statement node in SybaseAstStatement.cs).
 * Its item type says which child is set: DefaultValue for a column definition, Options for a table
 * constraint, Name for an inline index, ColumnName for a column set, ColumnType for a PERIOD FOR
 * SYSTEM_TIME.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TableColumnDefinition : AstNode
{
    private TableItemType _itemType;
    private ColumnDefinitionNode2 _defaultValue;
    private TableConstraintNode _options;
    private TableIndexDefinition _name;
    private UnaryWrapperNode _columnName;
    private PairNode10 _columnType;

    public TableColumnDefinition(TextRange textRange) : base(textRange)
    {
    }

    internal TableItemType GetItemType() => _itemType;

    internal void SetItemType(TableItemType value) => _itemType = value;

    [Child]
    internal ColumnDefinitionNode2 DefaultValue
    {
        get => _defaultValue;
        set { _defaultValue = value; value?.SetParentNode(this); }
    }

    [Child]
    internal TableConstraintNode Options
    {
        get => _options;
        set { _options = value; value?.SetParentNode(this); }
    }

    [Child]
    internal TableIndexDefinition Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal UnaryWrapperNode ColumnName
    {
        get => _columnName;
        set { _columnName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairNode10 ColumnType
    {
        get => _columnType;
        set { _columnType = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TableColumnDefinition);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Options != null)
            visitor.Visit(Options);
        if (Name != null)
            visitor.Visit(Name);
        if (ColumnName != null)
            visitor.Visit(ColumnName);
        if (ColumnType != null)
            visitor.Visit(ColumnType);
        base.AcceptChildren(ref visitor);
    }
}
