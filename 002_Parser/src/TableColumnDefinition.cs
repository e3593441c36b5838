/*
 * One item of a Sybase CREATE TABLE (the Columns of the statement node in SybaseAstStatement.cs).
 * Its item type says which child is set: DefaultValue for a column definition, Options for a table
 * constraint.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TableColumnDefinition : AstNode
{
    private TableItemType _itemType;
    private ColumnDefinitionNode2 _defaultValue;
    private TableConstraintNode _options;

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

    public override string NodeName => nameof(TableColumnDefinition);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Options != null)
            visitor.Visit(Options);
        base.AcceptChildren(ref visitor);
    }
}
