/*
 * One item of a Sybase CREATE TABLE (the Columns of the statement node in SybaseAstStatement.cs):
 * a TableItem, whose generic helpers (BaseTSqlTransformations.GetIdentitySpec, CollectColumnDefaults)
 * the Sybase refactoring calls on these lists. Its item type says which child is set: DefaultValue for
 * a column definition, Options for a table constraint, Name for an inline index (all three TableItem's),
 * ColumnName for a column set, ColumnType for a PERIOD FOR SYSTEM_TIME.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TableColumnDefinition : TableItem
{
    private UnaryWrapperNode _columnName;
    private PairNode10 _columnType;

    public TableColumnDefinition(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// A column-definition item around <paramref name="column"/>, with no source range (the
    /// transformations build their tables from these).
    /// </summary>
    internal static TableColumnDefinition Create(ColumnDefinitionNode2 column)
    {
        var item = new TableColumnDefinition(TextRange.Empty) { DefaultValue = column };
        item.SetItemType(TableItemType.ColumnDefinition);
        return item;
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
        if (ColumnName != null)
            visitor.Visit(ColumnName);
        if (ColumnType != null)
            visitor.Visit(ColumnType);
        base.AcceptChildren(ref visitor);
    }
}
