/*
 * Holds one identifier name as an expression node. It reads the name from the source text under a
 * token or a range, and a double-quoted spelling becomes a BracketedIdentifier3 with the quotes
 * removed. It converts to and from Parser.Omni.Ast.Identifier by copying the name and the text
 * range, and binding later attaches one ContextInfo through AssignInfo.
 */
using Parser.Base;
using Parser.Base.Binding;
using Util;
using Meta;
using System;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal class IdentifierExpression : Parser.Db2.Ast.Expression, IIdentifier, INameNode
{
    public IdentifierExpression(TextRange textRange) : base(textRange)
    {
    }

    internal IdentifierExpression(string name, TextRange textRange)
        : this(textRange)
    {
        SetName(name);
    }

    internal Parser.Omni.Ast.Identifier ToOmniIdentifier() => new(TextRange) { Name = Name };

    internal static IdentifierExpression FromOmniIdentifier(Parser.Omni.Ast.Identifier? omniIdentifier)
    {
        // A null input yields null rather than an empty node.
        if (omniIdentifier is null)
            return null;

        IdentifierExpression result = new(omniIdentifier.TextRange);
        result.SetName(omniIdentifier.Name);
        return result;
    }

    public override Parser.Omni.Ast.Expression AsOmniExpression()
        => ToOmniIdentifier();

    public string? Name
    {
        get;
        private set;
    }

    public void SetName(string? name)
    {
        Name = name;
    }

    internal static IdentifierExpression ParseCurrent(BaseSemantic semantic)
        => ParseRange(semantic, semantic.Token.TextRange);

    internal static IdentifierExpression ParseAt(BaseSemantic parentNode, int startOffset, int endOffset)
        => ParseRange(parentNode, new TextRange(startOffset, endOffset));

    /// <summary>
    /// Example: the text "Emp" is enclosed in double quotes, so the result is a
    /// BracketedIdentifier3 named Emp; the plain text Emp gives an IdentifierExpression named Emp.
    /// </summary>
    internal static IdentifierExpression ParseRange(BaseSemantic parentNode, TextRange textRange)
    {
        string text = parentNode.GetText(textRange);
        if (!Util.Helper.IsEnclosed(text.AsSpan(), '"', '"'))
            return new IdentifierExpression(text, textRange);

        BracketedIdentifier3 quoted = new(textRange);
        quoted.SetName(text[1..^1]);
        return quoted;
    }

    internal static IdentifierExpression ParseNext(BaseSemantic semantic)
    {
        // Advance runs first, so the identifier is read from the token after the current one.
        semantic.Advance();
        return ParseCurrent(semantic);
    }

    /// <summary>
    /// String == is ordinal and case-sensitive, so only an exact spelling matches.
    /// </summary>
    internal bool IsNamedKeyword() => Name == StringResolver.GetString(-322505900);

    /// <summary>
    /// A null name reads as an empty string, both here and in ToString.
    /// </summary>
    public string AsString => Name ?? string.Empty;

    public override string ToString() => AsString;

    public FullyQualifiedName FullName2 => new(Name, false);

    public ContextInfo? Info { get; private set; }

    public void AssignInfo(ContextInfo info)
    {
        // A second call throws, so info is attached at most once. The info's name node is pointed
        // back to this identifier only when it has none yet.
        if (Info is not null)
            throw new Exception(StringResolver.GetString(-322513238));

        Info = info;

        if (info.NameNode is null)
            info.AssignNameNode(this);
    }

    public bool IsResolved => Info is not null && Info.ResolvedAs != ResolvedKind.Unresolved;
    public override string NodeName => StringResolver.GetString(-322512371);
}
