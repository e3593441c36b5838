/*
 * Construction and shared state of TeradataSemanticParser: the constructor hands the lexer to
 * BaseSemantic, which keeps the token stream and position, and IsReplacing is the flag that the
 * CREATE and REPLACE routines set for the sub-parsers that copy it into their nodes.
 */
using Parser.Base;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    internal TeradataSemanticParser(BaseLexer lexer) : base(lexer)
    {
    }

    /// <summary>
    /// True while a REPLACE statement is parsed and false under CREATE; sub-parsers record it on
    /// the node they build.
    /// </summary>
    private bool IsReplacing { get; set; }
}
