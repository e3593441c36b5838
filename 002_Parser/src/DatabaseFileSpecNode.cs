/*
 * Describes one database file specification item: an item kind, three booleans, three optional
 * size values and five optional literal children. Only the literal children are part of the tree.
 * Setters re-parent them, and AcceptChildren visits NewName, LogicalName, PhysicalName, Filegroup
 * and Owner in that order before the base children. The kind, flags and sizes are plain state
 * reached through Get/Set pairs and are never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class DatabaseFileSpecNode(TextRange range) : AstNode(range)
{
    private AlterDatabaseFileSpecItemType itemType;
    /// <summary>
    /// These flags are stored independently and no setter clears another, so the code that fills
    /// the node decides which combinations it produces.
    /// </summary>
    private bool offline;
    private bool online;
    private bool isDefault;
    /// <summary>
    /// Nullable, so null separates "not set" from any SizeUnit value. The setters accept null to
    /// clear a size again.
    /// </summary>
    private SizeUnit? size;
    private SizeUnit? maxSize;
    private SizeUnit? fileGrowth;
    private NumericLiteral newName;
    private NumericLiteral logicalName;
    private NumericLiteral physicalName;
    private QuotedStringLiteral filegroup;
    private QuotedStringLiteral owner;

    [Child]
    internal NumericLiteral NewName {
        get {
            return newName;
        }
        set {
            newName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral LogicalName {
        get {
            return logicalName;
        }
        set {
            logicalName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral PhysicalName {
        get {
            return physicalName;
        }
        set {
            physicalName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Filegroup {
        get {
            return filegroup;
        }
        set {
            filegroup = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Owner {
        get {
            return owner;
        }
        set {
            owner = value;
            value?.SetParentNode(this);
        }
    }

    internal AlterDatabaseFileSpecItemType GetItemType()
    {
        return itemType;
    }

    internal void SetItemType(AlterDatabaseFileSpecItemType value)
    {
        itemType = value;
    }

    internal bool GetOffline()
    {
        return offline;
    }

    internal void SetOffline(bool value)
    {
        offline = value;
    }

    internal bool GetOnline()
    {
        return online;
    }

    internal void SetOnline(bool value)
    {
        online = value;
    }

    internal bool GetDefault()
    {
        return isDefault;
    }

    internal void SetDefault(bool value)
    {
        isDefault = value;
    }

    internal SizeUnit? GetSize()
    {
        return size;
    }

    internal void SetSize(SizeUnit? value)
    {
        size = value;
    }

    internal SizeUnit? GetMaxSize()
    {
        return maxSize;
    }

    internal void SetMaxSize(SizeUnit? value)
    {
        maxSize = value;
    }

    internal SizeUnit? GetFileGrowth()
    {
        return fileGrowth;
    }

    internal void SetFileGrowth(SizeUnit? value)
    {
        fileGrowth = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322550028);

    /// <summary>
    /// Only the five literal slots are walked. A visitor that needs the sizes or flags must read
    /// them through the getters.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (NewName is not null) {
            visitor.Visit(NewName);
        }

        if (LogicalName is not null) {
            visitor.Visit(LogicalName);
        }

        if (PhysicalName is not null) {
            visitor.Visit(PhysicalName);
        }

        if (Filegroup is not null) {
            visitor.Visit(Filegroup);
        }

        if (Owner is not null) {
            visitor.Visit(Owner);
        }
        base.AcceptChildren(ref visitor);
    }
}
