/*
 * A Db2 table name with its optional correlation name.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Both children are optional slots; each setter parents its value to this node, and null only
/// clears the slot.
/// </summary>
internal sealed class TableNameAliasNode : AstNode
{
    private QualifiedName2 _tableName;
    private IdentifierExpression _alias;

    public TableNameAliasNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedName2 TableName
    {
        get => _tableName;
        set
        {
            _tableName = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Left null when no alias is set; setting it parents the identifier to this node.
    /// </summary>
    [Child]
    internal IdentifierExpression Alias
    {
        get => _alias;
        set
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(TableNameAliasNode);

    /// <summary>
    /// The table name is visited before the alias, each only when set, and the base walk runs last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
            visitor.Visit(TableName);
        if (Alias != null)
            visitor.Visit(Alias);

        base.AcceptChildren(ref visitor);
    }
}
