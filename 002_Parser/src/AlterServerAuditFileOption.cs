/*
 * Holds one file option as a tree node, with the option kind kept as a plain value. Up to five
 * child nodes hold a path expression, two numeric values, an on/off setting and a quoted string.
 * Setters link each assigned child back to this node, and traversal visits the non-null children
 * in declared order before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterServerAuditFileOption : AstNode
{
    private AlterServerAuditFileOptionType _optionType;
    private SqlExpression _filePath;
    private NumericLiteral _maxSize;
    private NumericLiteral _maxFiles;
    private OnOffOptionNode _reserveDiskSpace;
    private QuotedStringLiteral _settings;

    public AlterServerAuditFileOption(TextRange range)
        : base(range)
    {
    }

    /// <summary>
    /// The option kind is not a child, so visitors never reach it; read it with GetOptionType.
    /// </summary>
    internal AlterServerAuditFileOptionType GetOptionType() => _optionType;

    internal void SetOptionType(AlterServerAuditFileOptionType alterServerAuditFileOptionType) => _optionType = alterServerAuditFileOptionType;

    /// <summary>
    /// Assigning a child calls SetParentNode on it so the child can reach this option; null only
    /// clears the field.
    /// </summary>
    [Child]
    internal SqlExpression FilePath
    {
        get => _filePath;
        set
        {
            _filePath = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral MaxSize
    {
        get => _maxSize;
        set
        {
            _maxSize = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral MaxFiles
    {
        get => _maxFiles;
        set
        {
            _maxFiles = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode ReserveDiskSpace
    {
        get => _reserveDiskSpace;
        set
        {
            _reserveDiskSpace = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Settings
    {
        get => _settings;
        set
        {
            _settings = value;
            value?.SetParentNode(this);
        }
    }


    /// <inheritdoc/>
    public override string NodeName => nameof(AlterServerAuditFileOption);

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.FilePath is not null)
            visitor.Visit(this.FilePath);
        if (this.MaxSize is not null)
            visitor.Visit(this.MaxSize);
        if (this.MaxFiles is not null)
            visitor.Visit(this.MaxFiles);
        if (this.ReserveDiskSpace is not null)
            visitor.Visit(this.ReserveDiskSpace);
        if (this.Settings is not null)
            visitor.Visit(this.Settings);
        base.AcceptChildren(ref visitor);
    }
}
