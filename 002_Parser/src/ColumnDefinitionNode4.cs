/*
 * One item of a CREATE TABLE (CreateTableStatement7.TableItems) or of a type's argument list. Its
 * item type says which child is set: DefaultValue for a column definition, Options for a table
 * constraint, Name for an inline index, NameNode for a column set, DefaultNode for a PERIOD FOR
 * SYSTEM_TIME.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ColumnDefinitionNode4 : AstNode
{
    private TableItemType _itemType;
    private ColumnDefinitionNode2 _defaultValue;
    private TableConstraintNode _options;
    private TableIndexDefinition _name;
    private ParenthesizedNode _nameNode;
    private PairNode10 _defaultNode;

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

    [Child]
    internal TableIndexDefinition Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ParenthesizedNode NameNode
    {
        get => _nameNode;
        set { _nameNode = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairNode10 DefaultNode
    {
        get => _defaultNode;
        set { _defaultNode = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ColumnDefinitionNode4);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Options != null)
            visitor.Visit(Options);
        if (Name != null)
            visitor.Visit(Name);
        if (NameNode != null)
            visitor.Visit(NameNode);
        if (DefaultNode != null)
            visitor.Visit(DefaultNode);
        base.AcceptChildren(ref visitor);
    }
}
