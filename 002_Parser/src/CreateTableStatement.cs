/*
 * A table-definition node that gathers thirteen optional single children and two child lists:
 * constraints as SingleChildNode2 entries and indexes as NumericLiteral entries. It derives from
 * AstNode directly rather than from a statement base. Every single-child setter stores the value
 * and makes this node its parent, and both lists are created and owned on first read. Visiting
 * walks the single children in a fixed order and then the two lists, and that order is what
 * visitors see.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class CreateTableStatement(TextRange range) : AstNode(range)
{
    /// <summary>
    /// Both lists stay null until their property is first read, so a table with no constraints or
    /// indexes holds no list until then.
    /// </summary>
    private OwnedList<SingleChildNode2>? _constraints;
    private OwnedList<NumericLiteral>? _indexes;
    /// <summary>
    /// Every single child is optional, and the code here requires none of them; a field stays null
    /// until the parser assigns it.
    /// </summary>
    private QuotedStringLiteral? _schemaName;
    private SimpleName? _tableName;
    private SimpleName? _fileGroup;
    private SimpleName? _textImage;
    /// <summary>
    /// PrimaryKey, ClusteredKey, UniqueKey and Check all hold NumericLiteral nodes, as do the
    /// Indexes entries.
    /// </summary>
    private NumericLiteral? _primaryKey;
    private NumericLiteral? _clusteredKey;
    private NumericLiteral? _uniqueKey;
    private FilestreamOptionNode? _partition;
    private SimpleName? _filestream;
    private NumericLiteral? _check;
    private QuotedStringLiteral? _comment;
    private QuotedStringLiteral? _description;
    private ClauseNode2? _storage;

    [Parser.Base.Child]
    internal QuotedStringLiteral? SchemaName
    {
        get { return _schemaName; }
        set
        {
            // Only the new value is reparented; the node previously held is simply replaced.
            _schemaName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? TableName
    {
        get { return _tableName; }
        set
        {
            _tableName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? FileGroup
    {
        get { return _fileGroup; }
        set
        {
            _fileGroup = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? TextImage
    {
        get { return _textImage; }
        set
        {
            _textImage = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? PrimaryKey
    {
        get { return _primaryKey; }
        set
        {
            _primaryKey = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? ClusteredKey
    {
        get { return _clusteredKey; }
        set
        {
            _clusteredKey = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? UniqueKey
    {
        get { return _uniqueKey; }
        set
        {
            _uniqueKey = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FilestreamOptionNode? Partition
    {
        get { return _partition; }
        set
        {
            _partition = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? Filestream
    {
        get { return _filestream; }
        set
        {
            _filestream = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? Check
    {
        get { return _check; }
        set
        {
            _check = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? Comment
    {
        get { return _comment; }
        set
        {
            _comment = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? Description
    {
        get { return _description; }
        set
        {
            _description = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal ClauseNode2? Storage
    {
        get { return _storage; }
        set
        {
            _storage = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<SingleChildNode2> Constraints
    {
        // The getter never returns null: the first read creates an empty list owned by this node.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _constraints ??= new OwnedList<SingleChildNode2>(this); }
    }

    [Parser.Base.Child]
    internal OwnedList<NumericLiteral> Indexes
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _indexes ??= new OwnedList<NumericLiteral>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322550197);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Single children are visited in a fixed order, starting with schema name and table name
        // and ending with Storage. Reordering these checks changes what order-sensitive visitors
        // see.
        if (SchemaName != null)
            visitor.Visit(SchemaName);

        if (TableName != null)
            visitor.Visit(TableName);

        if (FileGroup != null)
            visitor.Visit(FileGroup);

        if (TextImage != null)
            visitor.Visit(TextImage);

        if (PrimaryKey != null)
            visitor.Visit(PrimaryKey);

        if (ClusteredKey != null)
            visitor.Visit(ClusteredKey);

        if (UniqueKey != null)
            visitor.Visit(UniqueKey);

        if (Partition != null)
            visitor.Visit(Partition);

        if (Filestream != null)
            visitor.Visit(Filestream);

        if (Check != null)
            visitor.Visit(Check);

        if (Comment != null)
            visitor.Visit(Comment);

        if (Description != null)
            visitor.Visit(Description);

        if (Storage != null)
            visitor.Visit(Storage);

        // Lists come after every single child: first each non-null constraint, then each non-null
        // index. Reading them here creates any missing list.
        if (Constraints != null)
        {
            foreach (var child in Constraints)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        if (Indexes != null)
        {
            foreach (var index in Indexes)
            {
                if (index is not null)
                    visitor.Visit(index);
            }
        }

        // The base node's children are visited last, after everything this node owns.
        base.AcceptChildren(ref visitor);
    }
}
