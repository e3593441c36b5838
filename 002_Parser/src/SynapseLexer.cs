/*
 * The Synapse lexer: the T-SQL scanning and keywords of TSqlLexer2.
 */
internal sealed class SynapseLexer : TSqlLexer2
{
	internal SynapseLexer(string text, bool htmlEncode) : base(text, htmlEncode)
	{
	}
}
