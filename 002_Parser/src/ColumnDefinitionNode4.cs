/*
 * One item of a CREATE TABLE (CreateTableStatement7.TableItems) or of a type's argument list. Its
 * item type says which child is set: DefaultValue for a column definition, Options for a table
 * constraint.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ColumnDefinitionNode4 : AstNode
{
    private TableItemType _itemType;
    private ColumnDefinitionNode2 _defaultValue;
    private TableConstraintNode _options;

    public ColumnDefinitionNode4(TextRange textRange) : base(textRange)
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

    public override string NodeName => nameof(ColumnDefinitionNode4);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Options != null)
            visitor.Visit(Options);
        base.AcceptChildren(ref visitor);
    }
}
