/*
 * Abstract expression base whose constructor stores the given string as its text, which can later
 * be read or replaced through GetText and SetText.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal abstract class NamedExpression2 : Expression
{
    protected NamedExpression2(string closingQuote, TextRange textRange) : base(textRange)
    {
        SetText(closingQuote);
    }
    internal string GetText()
    {
        return this.text;
    }

    internal void SetText(string value)
    {
        text = value;
    }

    private string text;
}
