/*
 * The SQL Server lexer: TSqlLexer's scanning, with the keywords of TSqlKeywordTable, the lookup
 * built from the TokenId names. SynapseLexer and FabricWarehouseLexer derive from it.
 */
using System;
using System.Collections.Frozen;
using Parser.TSQL.Base;

internal class TSqlLexer2 : TSqlLexer
{
	internal TSqlLexer2(string text, bool htmlEncode) : base(text, htmlEncode)
	{
	}

	private protected override FrozenDictionary<string, TokenId>.AlternateLookup<ReadOnlySpan<char>> KeywordLookup => TSqlKeywordTable.KeywordSpanLookup;
}
