/*
 * Captures the options of a bulk rowset source. Provider, data source, query and the file settings
 * are quoted string literals; the delimiter, row and field terminators and escape character are
 * expressions. It also holds an owned list of ConstraintEntry columns, a bulk option kind and a
 * header flag. Every single child is reparented by its setter and the list is created lazily with
 * this node as owner. AcceptChildren visits the eleven single children in declaration order, then
 * the columns, then the base class.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class OpenRowsetBulkNode : AstNode
{
    [Child]
    internal QuotedStringLiteral Provider
    {
        get => provider;
        set
        {
            provider = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral provider;

    [Child]
    internal QuotedStringLiteral DataSource
    {
        get => dataSource;
        set
        {
            dataSource = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral dataSource;

    [Child]
    internal QuotedStringLiteral Query
    {
        get => query;
        set
        {
            query = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral query;

    [Child]
    internal QuotedStringLiteral Format
    {
        get => format;
        set
        {
            format = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral format;

    [Child]
    internal QuotedStringLiteral Codepage
    {
        get => codepage;
        set
        {
            codepage = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral codepage;

    /// <summary>
    /// FirstRow and LastRow are held as quoted string literals like the other text options, not as
    /// numbers, so any numeric reading of them happens outside this node.
    /// </summary>
    [Child]
    internal QuotedStringLiteral FirstRow
    {
        get => firstRow;
        set
        {
            firstRow = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral firstRow;

    [Child]
    internal QuotedStringLiteral LastRow
    {
        get => lastRow;
        set
        {
            lastRow = value;
            value?.SetParentNode(this);
        }
    }
    
    private QuotedStringLiteral lastRow;

    /// <summary>
    /// From here on the options are general SqlExpression nodes rather than string literals, so the
    /// delimiter and terminators may be any expression the parser produced.
    /// </summary>
    [Child]
    internal SqlExpression Delimiter
    {
        get => delimiter;
        set
        {
            delimiter = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression delimiter;

    [Child]
    internal SqlExpression RowTerminator
    {
        get => rowTerminator;
        set
        {
            rowTerminator = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression rowTerminator;

    [Child]
    internal SqlExpression FieldTerminator
    {
        get => fieldTerminator;
        set
        {
            fieldTerminator = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression fieldTerminator;

    [Child]
    internal SqlExpression EscapeCharacter
    {
        get => escapeCharacter;
        set
        {
            escapeCharacter = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression escapeCharacter;

    [Child]
    internal OwnedList<ConstraintEntry> Columns => columns ??= new OwnedList<ConstraintEntry>(this);
    private OwnedList<ConstraintEntry> columns;

    /// <summary>
    /// The bulk option kind and the header flag live only in these fields. AcceptChildren does not
    /// visit them, so a visitor that needs them must call the getters.
    /// </summary>
    private OpenRowsetBulkOptionType bulkOption;

    private bool hasHeader;

    public OpenRowsetBulkNode(TextRange range)
        : base(range)
    {
    }

    internal OpenRowsetBulkOptionType GetBulkOption()
    {
        return bulkOption;
    }

    internal void SetBulkOption(OpenRowsetBulkOptionType value)
    {
        bulkOption = value;
    }

    internal bool GetHasHeader()
    {
        return hasHeader;
    }

    internal void SetHasHeader(bool value)
    {
        hasHeader = value;
    }

    public override string NodeName => StringResolver.GetString(-322564048);

    /// <summary>
    /// Null single children are skipped one by one, so a node with only Provider and Format set
    /// hands the visitor exactly those two, then any columns, then the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Provider != null)
            visitor.Visit(Provider);
        if (DataSource != null)
            visitor.Visit(DataSource);
        if (Query != null)
            visitor.Visit(Query);
        if (Format != null)
            visitor.Visit(Format);
        if (Codepage != null)
            visitor.Visit(Codepage);
        if (FirstRow != null)
            visitor.Visit(FirstRow);
        if (LastRow != null)
            visitor.Visit(LastRow);
        if (Delimiter != null)
            visitor.Visit(Delimiter);
        if (RowTerminator != null)
            visitor.Visit(RowTerminator);
        if (FieldTerminator != null)
            visitor.Visit(FieldTerminator);
        if (EscapeCharacter != null)
            visitor.Visit(EscapeCharacter);
        if (Columns != null)
        {
            foreach (var item in Columns)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
