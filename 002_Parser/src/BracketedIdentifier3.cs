/*
 * Identifier node built from delimited text and stored without its delimiters.
 */
using Parser.Base;

internal sealed class BracketedIdentifier3 : IdentifierExpression
{
    public BracketedIdentifier3(TextRange range) : base(range)
    {
    }

    internal BracketedIdentifier3(string syntax, TextRange range) : this(range)
    {
        // For "[Order Id]" the name becomes "Order Id"; input shorter than two characters makes
        // the range throw.
        SetName(syntax[1..^1]);
    }

    public string GetIdentifierText()
    {
        return Name ?? string.Empty;
    }

    public override string ToString()
    {
        return GetIdentifierText();
    }


    public override string NodeName => "Semantic Object Identifier Node";
}
