/*
 * Holds the parsed parts of an alter-fulltext-stoplist statement: two kind values kept as plain
 * fields behind get and set methods, a stoplist name, and four optional quoted string options.
 * Each child setter stores its node and makes this statement its parent. AcceptChildren walks the
 * non-null children in a fixed order before handing over to the base traversal.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterFulltextStoplistStatement : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// The two kind values are not nodes, so AcceptChildren never visits them. Visitors must read
    /// them through the accessor methods.
    /// </summary>
    private AlterFulltextStoplistType _stoplistType;
    private AlterFulltextStoplistDropType _stoplistDropType;
    private SimpleName _stoplistName;
    private QuotedStringLiteral _languageOption;
    private QuotedStringLiteral _sourceOption;
    private QuotedStringLiteral _targetOption;
    private QuotedStringLiteral _ownerOption;

    public AlterFulltextStoplistStatement(TextRange textRange) : base(textRange) { }

    internal AlterFulltextStoplistType GetStoplistType() => _stoplistType;

    internal void SetStoplistType(AlterFulltextStoplistType value) => _stoplistType = value;

    internal AlterFulltextStoplistDropType GetStoplistDropType() => _stoplistDropType;

    internal void SetStoplistDropType(AlterFulltextStoplistDropType value) => _stoplistDropType = value;

    [Child]
    internal SimpleName StoplistName
    {
        get => _stoplistName;
        // Assigning null just clears the slot. A replaced node is not touched here, so its own
        // parent link is left as it was.
        set
        {
            _stoplistName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral LanguageOption
    {
        get => _languageOption;
        set
        {
            _languageOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral SourceOption
    {
        get => _sourceOption;
        set
        {
            _sourceOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral TargetOption
    {
        get => _targetOption;
        set
        {
            _targetOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral OwnerOption
    {
        get => _ownerOption;
        set
        {
            _ownerOption = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322553810);

    /// <summary>
    /// The order is name, language, source, target, owner, then the base traversal. Unset options
    /// are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (StoplistName != null)
        {
            visitor.Visit(StoplistName);
        }
        if (LanguageOption != null)
        {
            visitor.Visit(LanguageOption);
        }
        if (SourceOption != null)
        {
            visitor.Visit(SourceOption);
        }
        if (TargetOption != null)
        {
            visitor.Visit(TargetOption);
        }
        if (OwnerOption != null)
        {
            visitor.Visit(OwnerOption);
        }
        base.AcceptChildren(ref visitor);
    }
}
