/*
 * Base of the Teradata literal nodes that keep their source text (integer and float literals):
 * the text is given at construction and read back through GetText.
 */
using Parser.Base;

internal abstract class NamedNodeBase : Parser.Teradata.Ast.Expression
{
    private readonly string _text;

    protected NamedNodeBase(TextRange textRange) : base(textRange)
    {
    }

    protected NamedNodeBase(string text, TextRange textRange) : base(textRange)
    {
        _text = text;
    }

    public string GetText() => _text;
}
