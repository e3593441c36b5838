/*
 * Collects the options of a backup statement in one node. It has thirteen optional single-child
 * slots (mostly expressions, plus a punctuation node, a quoted string and a simple name), a lazily
 * created list of encryptor option nodes, and a general option kind kept as plain state. Each
 * setter stores its node and makes this node the parent, and the list owns its items the same way.
 * AcceptChildren walks the slots in declaration order, then the list, then the base children, so
 * visitors see the options in a fixed order.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class BackupOptionsNode(TextRange range) : AstNode(range)
{
    /// <summary>
    /// This is not a child. It is read and written only through GetOptionType and SetOptionType,
    /// and it is never visited.
    /// </summary>
    private GeneralBackupOptionType optionType;
    /// <summary>
    /// Backing field for Extras; it stays null until Extras is first read.
    /// </summary>
    private OwnedList<EncryptorOptionNode> extras;
    private SqlExpression disk;
    private SqlExpression tape;
    private SqlExpression url;
    private SqlExpression mirror;
    private PunctuationNode compression;
    private SqlExpression checksum;
    private SqlExpression password;
    private SqlExpression expiry;
    private SqlExpression label;
    private SqlExpression description;
    private QuotedStringLiteral media;
    private SimpleName destination;
    private SqlExpression retention;

    /// <summary>
    /// Only the new value is re-parented. The setter does not touch the child it replaces, and
    /// assigning null simply empties the slot.
    /// </summary>
    [Child]
    internal SqlExpression Disk {
        get {
            return disk;
        }
        set {
            disk = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Tape {
        get {
            return tape;
        }
        set {
            tape = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Url {
        get {
            return url;
        }
        set {
            url = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Mirror {
        get {
            return mirror;
        }
        set {
            mirror = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Typed as a punctuation node rather than an expression, unlike most neighbouring slots, so
    /// visitors receive it under that type.
    /// </summary>
    [Child]
    internal PunctuationNode Compression {
        get {
            return compression;
        }
        set {
            compression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Checksum {
        get {
            return checksum;
        }
        set {
            checksum = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Password {
        get {
            return password;
        }
        set {
            password = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Expiry {
        get {
            return expiry;
        }
        set {
            expiry = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Label {
        get {
            return label;
        }
        set {
            label = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Description {
        get {
            return description;
        }
        set {
            description = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Media {
        get {
            return media;
        }
        set {
            media = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Destination {
        get {
            return destination;
        }
        set {
            destination = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Retention {
        get {
            return retention;
        }
        set {
            retention = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<EncryptorOptionNode> Extras {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            // Created on first read with this node as owner, so reading Extras never yields null
            // and callers add items to the returned list.
            return extras ?? (extras = new OwnedList<EncryptorOptionNode>(this));
        }
    }

    internal GeneralBackupOptionType GetOptionType()
    {
        return optionType;
    }

    internal void SetOptionType(GeneralBackupOptionType value)
    {
        optionType = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322560164);

    /// <summary>
    /// Changing the order of these checks changes the sequence in which any order-sensitive visitor
    /// receives the options.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Disk is not null) {
            visitor.Visit(Disk);
        }

        if (Tape is not null) {
            visitor.Visit(Tape);
        }

        if (Url is not null) {
            visitor.Visit(Url);
        }

        if (Mirror is not null) {
            visitor.Visit(Mirror);
        }

        if (Compression is not null) {
            visitor.Visit(Compression);
        }

        if (Checksum is not null) {
            visitor.Visit(Checksum);
        }

        if (Password is not null) {
            visitor.Visit(Password);
        }

        if (Expiry is not null) {
            visitor.Visit(Expiry);
        }

        if (Label is not null) {
            visitor.Visit(Label);
        }

        if (Description is not null) {
            visitor.Visit(Description);
        }

        if (Media is not null) {
            visitor.Visit(Media);
        }

        if (Destination is not null) {
            visitor.Visit(Destination);
        }

        if (Retention is not null) {
            visitor.Visit(Retention);
        }

        // Reading Extras here creates an empty list if none existed, so the field is non-null
        // after any visit. Null items in the list are skipped.
        if (Extras is not null) {
            foreach (var option in Extras) {
                if (option is not null) {
                    visitor.Visit(option);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
