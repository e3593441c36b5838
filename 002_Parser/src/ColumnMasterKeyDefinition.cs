/*
 * Represents one item of a column master key definition: an item kind plus up to three quoted
 * string children for the key name, value and options. The child setters make this node the parent
 * of each assigned literal. AcceptChildren visits name, value and options in that order before the
 * base walk.
 */
#nullable enable

using Parser.TSQL.Base;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
internal sealed class ColumnMasterKeyDefinition : AstNode
{
    /// <summary>
    /// Holds the enum's zero value until SetItemType is called. Nothing here ties the kind to which
    /// literals are filled, so any of them may be null.
    /// </summary>
    private CreateColumnMasterKeyItemType _itemType;
    private QuotedStringLiteral? _keyName;
    private QuotedStringLiteral? _keyValue;
    private QuotedStringLiteral? _keyOptions;

    internal CreateColumnMasterKeyItemType GetItemType() => this._itemType;
    internal void SetItemType(CreateColumnMasterKeyItemType a) { this._itemType = a; }

    [Child] internal QuotedStringLiteral? KeyName { get => _keyName; set { _keyName = value; value?.SetParentNode(this); } }
    [Child] internal QuotedStringLiteral? KeyValue { get => _keyValue; set { _keyValue = value; value?.SetParentNode(this); } }
    [Child] internal QuotedStringLiteral? KeyOptions { get => _keyOptions; set { _keyOptions = value; value?.SetParentNode(this); } }

    public ColumnMasterKeyDefinition(TextRange a) : base(a) { }

    public override string NodeName => "CREATE_COLUMN_MASTER_KEY";

    /// <summary>
    /// Null literals are skipped, so an item with only KeyName set yields a single visit before the
    /// base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (KeyName != null) { visitor.Visit(KeyName); }
        if (KeyValue != null) { visitor.Visit(KeyValue); }
        if (KeyOptions != null) { visitor.Visit(KeyOptions); }
        base.AcceptChildren(ref visitor);
    }
}
