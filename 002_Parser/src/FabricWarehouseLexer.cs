/*
 * The Fabric Warehouse lexer: the T-SQL scanning and keywords of TSqlLexer2, over plain (not
 * HTML-encoded) text.
 */
internal sealed class FabricWarehouseLexer : TSqlLexer2
{
	internal FabricWarehouseLexer(string text) : base(text, false)
	{
	}
}
