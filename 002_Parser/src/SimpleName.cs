/*
 * A one-part name of the T-SQL tree, kept as written in the script (delimiters included). Create
 * builds one with no source range, for names made by the converters; ReadIdentifier and
 * ReadNextIdentifier read the current or the next token of a parser. Binding attaches one
 * ContextInfo through AssignInfo.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal class SimpleName : SqlExpression, IIdentifier, INameNode
{
    public SimpleName(TextRange range) : base(range)
    {
    }

    public SimpleName(string name, TextRange range) : base(range)
    {
        Name = name;
    }

    public string Name { get; set; }

    internal static SimpleName Create(string name) => new(name, TextRange.Empty);

    /// <summary>
    /// The name is the text of the parser's current token, the one just consumed.
    /// </summary>
    internal static SimpleName ReadIdentifier(BaseSemantic parser)
        => new(parser.GetText(parser.Token.TextRange), parser.Token.TextRange);

    /// <summary>
    /// Consumes the look-ahead token and reads the name from it.
    /// </summary>
    internal static SimpleName ReadNextIdentifier(BaseSemantic parser)
    {
        parser.Advance();
        return ReadIdentifier(parser);
    }

    public string AsString => Name ?? string.Empty;

    public FullyQualifiedName FullName2 => new(Name, false);

    public ContextInfo? Info { get; private set; }

    public void AssignInfo(ContextInfo info)
    {
        // Info is attached at most once, as on the other identifier nodes.
        if (Info is not null)
            throw new Exception("Try to assign new binding info to the identifier is prohibited.");

        Info = info;

        if (info.NameNode is null)
            info.AssignNameNode(this);
    }

    public bool IsResolved => Info is { ResolvedAs: not ResolvedKind.Unresolved };

    public override string ToString() => AsString;

    public override string NodeName => nameof(SimpleName);
}
