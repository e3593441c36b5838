/*
 * Holds one specification item as a tree node, with an item kind kept as a plain value and one
 * optional SimpleName child. That child is the only thing traversal visits before the base class's
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterServerAuditSpecificationItem : AstNode
{
    private AlterServerAuditSpecificationItemType _itemType;
    private SimpleName _detail;

    public AlterServerAuditSpecificationItem(TextRange range)
        : base(range)
    {
    }

    internal AlterServerAuditSpecificationItemType GetItemType() => _itemType;

    internal void SetItemType(AlterServerAuditSpecificationItemType alterServerAuditSpecificationItemType) => _itemType = alterServerAuditSpecificationItemType;

    /// <summary>
    /// The setter stores the name and links its parent to this item.
    /// </summary>
    [Child]
    internal SimpleName Detail
    {
        get => _detail;
        set
        {
            _detail = value;
            value?.SetParentNode(this);
        }
    }


    /// <inheritdoc/>
    public override string NodeName => nameof(AlterServerAuditSpecificationItem);

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Detail is not null)
            visitor.Visit(this.Detail);
        base.AcceptChildren(ref visitor);
    }
}
